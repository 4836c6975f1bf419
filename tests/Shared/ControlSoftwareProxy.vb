Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports Solrato.S200.Control.ApplicationManagement

''' <summary>
''' The control software's services (IControlSoftware) for a job: the main form, what the job's own
''' answer gives, and for every other member its type's default.
''' </summary>
Public Class ControlSoftwareProxy
    Inherits RealProxy

    ''' <summary>Answers one call of the services; False leaves it to the default.</summary>
    Public Delegate Function Answer(ByVal callMessage As IMethodCallMessage, ByRef result As Object) As Boolean

    Private ReadOnly _mainForm As Form
    Private ReadOnly _answer As Answer

    Private Sub New(ByVal mainForm As Form, ByVal answer As Answer)
        MyBase.New(GetType(IControlSoftware))
        _mainForm = mainForm
        _answer = answer
    End Sub

    Public Shared Function Create(ByVal mainForm As Form, ByVal answer As Answer) As IControlSoftware
        Return CType(New ControlSoftwareProxy(mainForm, answer).GetTransparentProxy(), IControlSoftware)
    End Function

    Public Overrides Function Invoke(ByVal message As IMessage) As IMessage
        Dim callMessage As IMethodCallMessage = CType(message, IMethodCallMessage)
        Dim returnType As Type = CType(callMessage.MethodBase, Reflection.MethodInfo).ReturnType
        Dim result As Object = Nothing
        If callMessage.MethodName = "get_MainForm" Then
            result = _mainForm
        ElseIf Not _answer(callMessage, result) AndAlso returnType.IsValueType AndAlso returnType IsNot GetType(Void) Then
            result = Activator.CreateInstance(returnType)
        End If
        Return New ReturnMessage(result, Nothing, 0, callMessage.LogicalCallContext, callMessage)
    End Function

    ''' <summary>Prints the exception a call reports (its last argument) as "name=exception".</summary>
    Public Shared Sub PrintException(ByVal name As String, ByVal callMessage As IMethodCallMessage)
        Console.WriteLine(name & "=" & callMessage.Args(callMessage.ArgCount - 1).ToString())
    End Sub

    ''' <summary>Prints a message box's texts ("message=") and answers OK, or the button named (else the first).</summary>
    Public Shared Function AnswerMessage(ByVal callMessage As IMethodCallMessage, Optional ByVal button As String = Nothing) As Object
        Dim texts As String = String.Join("|", callMessage.Args.OfType(Of String)())
        Console.WriteLine("message=" & texts)
        If CType(callMessage.MethodBase, Reflection.MethodInfo).ReturnType Is GetType(DialogResult) Then Return DialogResult.OK
        Return System.Math.Max(0, texts.Split("|"c).Skip(1).ToList().IndexOf(button))
    End Function

End Class
