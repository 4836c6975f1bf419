' Stands in for System.Windows.Forms.AxHost, the ActiveX host that the generated wrappers
' AxBCOMLNKLib.AxBComLnk (005) and AxBMETHLNKLib.AxBMethLnk (006) derive from. A plain control:
' where COM would create the registered control by its class id, it takes the simulated control
' of this assembly, and its ConnectionPointCookie advises the wrapper's event sink with it.

Imports System.ComponentModel

Namespace SimulatedInstrument

    Public MustInherit Class ActiveXHost
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _clsid As Guid
        Private _instance As Object
        Private _aboutBox As AboutBoxDelegate

        Protected Sub New(ByVal clsid As String)
            _clsid = New Guid(clsid)
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property OcxState As System.Windows.Forms.AxHost.State

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ''' <summary>The control is created when the designer code has set it up, as AxHost does.</summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            CreateControlInstance()
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            CreateControlInstance()
            MyBase.OnHandleCreated(e)
        End Sub

        Private Sub CreateControlInstance()
            If _instance IsNot Nothing Then Return
            _instance = CreateInstanceCore(_clsid)
            AttachInterfaces()
            CreateSink()
        End Sub

        ''' <summary>The simulated control registered under the class id.</summary>
        Protected Overridable Function CreateInstanceCore(ByVal clsid As Guid) As Object
            Select Case clsid
                Case New Guid("bd1dccec-5b28-11cf-b8c9-00608cc191e2")
                    Return New ComLink()
                Case New Guid("fd1bfe83-6c5c-11d4-9ee1-00a024a67738")
                    Return New MethodLink()
            End Select
            Throw New System.Runtime.InteropServices.COMException("Class not registered: " & clsid.ToString("B"), &H80040154)
        End Function

        Public Function GetOcx() As Object
            Return _instance
        End Function

        Protected Overridable Sub AttachInterfaces()
        End Sub

        Protected Overridable Sub CreateSink()
        End Sub

        Protected Overridable Sub DetachSink()
        End Sub

        Protected Sub SetAboutBoxDelegate(ByVal d As AboutBoxDelegate)
            _aboutBox = d
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso _instance IsNot Nothing Then
                DetachSink()
                DirectCast(_instance, IDisposable).Dispose()
                _instance = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

        Protected Delegate Sub AboutBoxDelegate()

        Public Enum ActiveXInvokeKind
            MethodInvoke
            PropertyGet
            PropertySet
        End Enum

        Public Class InvalidActiveXStateException
            Inherits Exception

            Public Sub New(ByVal name As String, ByVal kind As ActiveXInvokeKind)
                MyBase.New(String.Format("Invalid ActiveX state: {0} ({1}) called before the control was created.", name, kind))
            End Sub
        End Class

        <AttributeUsage(AttributeTargets.Class)>
        Public NotInheritable Class ClsidAttribute
            Inherits Attribute

            Public Sub New(ByVal clsid As String)
                Value = clsid
            End Sub

            Public ReadOnly Property Value As String
        End Class

        ''' <summary>Connects an event sink to the connection point of the control for the event interface.</summary>
        Public Class ConnectionPointCookie
            Private _point As IConnectionPoint
            Private _cookie As Integer

            Public Sub New(ByVal source As Object, ByVal sink As Object, ByVal eventInterface As Type)
                Dim iid As Guid = eventInterface.GUID
                DirectCast(source, IConnectionPointContainer).FindConnectionPoint(iid, _point)
                _point.Advise(sink, _cookie)
            End Sub

            Public Sub Disconnect()
                If _point Is Nothing Then Return
                _point.Unadvise(_cookie)
                _point = Nothing
            End Sub
        End Class

    End Class

End Namespace

Namespace AxBCOMLNKLib

    ''' <summary>The host of AxBComLnk; the wrapper's base name binds to this class.</summary>
    Public MustInherit Class AxHost
        Inherits SimulatedInstrument.ActiveXHost

        Protected Sub New(ByVal clsid As String)
            MyBase.New(clsid)
        End Sub
    End Class

End Namespace

Namespace AxBMETHLNKLib

    ''' <summary>The host of AxBMethLnk; the wrapper's base name binds to this class.</summary>
    Public MustInherit Class AxHost
        Inherits SimulatedInstrument.ActiveXHost

        Protected Sub New(ByVal clsid As String)
            MyBase.New(clsid)
        End Sub
    End Class

End Namespace
