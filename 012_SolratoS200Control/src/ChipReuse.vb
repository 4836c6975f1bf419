Imports Solrato.XmlManagement
Imports System.Text
Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase
Imports System.Globalization

Public Class ChipReuse
    Implements IComparable, IDisposable

    Private _type As ChipReuseType
    ''' <summary>
    ''' Records built from a chip are stamped with the creation time. Records loaded from XML
    ''' replace it with the stored value.
    ''' </summary>
    Private _dateWhenAdded As Date = Now
    Private _chip As ChipInformation

    Friend Sub New(ByVal type As ChipReuseType, ByVal node As Xml.XmlNode)
        _type = type
        ' The node must carry DateWhenAdded. It is parsed with the invariant culture to match
        ' Save, so files round-trip regardless of the user's locale.
        _dateWhenAdded = DateTime.Parse(node.Attributes("DateWhenAdded").Value, DateTimeFormatInfo.InvariantInfo)
        _chip = New ChipInformation(node)
    End Sub
    Friend Sub New(ByVal type As ChipReuseType, ByVal chip As ChipInformation)
        _type = type
        _chip = chip
    End Sub

    Public ReadOnly Property ReuseType() As ChipReuseType
        Get
            Return _type
        End Get
    End Property

    Public ReadOnly Property Chip() As ChipInformation
        Get
            Return _chip
        End Get
    End Property

    Friend Sub Save(ByVal section As XmlSection)
        ' The invariant general format keeps whole seconds only, for example 03/14/2021 09:05:07.
        ' Two records added in the same second therefore compare equal after reload.
        section.AddAttribute("DateWhenAdded", _dateWhenAdded.ToString(DateTimeFormatInfo.InvariantInfo))
        _chip.SaveInXmlSection(section)
    End Sub

    Public Overrides Function ToString() As String
        Dim sb As New StringBuilder
        sb.Append(_chip.ChipName)
        sb.Append(": Id=")
        sb.Append(_chip.ChipId)
        Return sb.ToString
    End Function

    ' IComparable
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        ' Sorts oldest first. The argument must be a non-null ChipReuse.
        Return _dateWhenAdded.CompareTo(DirectCast(obj, ChipReuse)._dateWhenAdded)
    End Function


#Region "Disposal"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The record owns its chip and releases it once. After that Chip returns Nothing.
        If Not Me.disposedValue Then
            If _chip IsNot Nothing Then
                _chip = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
