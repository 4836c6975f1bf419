Imports Solrato.Data.DataManagementBase

''' <summary>
''' Method class.
''' </summary>
Public Class Method
    Inherits MethodBase

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Method constructor.
    ''' </summary>
    ''' <param name="title">The title of the method.</param>
    ''' <param name="method">The method text.</param>
    Friend Sub New(ByVal title As String, ByVal method As String)
        MyBase.New()
        _title = title
        _method = method
    End Sub

    ''' <summary>
    ''' Loads the method title and text from the result file.
    ''' </summary>
    ''' <param name="resultBlockHandle">An identifier of the result file.</param>
    Friend Sub Load(ByVal resultBlockHandle As Integer)
        ' The method is read in two calls. The first passes a text length of 0 and returns the
        ' text length. The second reads into a buffer one character longer. For example, info
        ' 120 gives a 121-character buffer and a 120-character method.
        Dim methodText As String
        ' The title buffer is 261 characters, and the title ends at the first null character.
        Dim methodTitle As String = New String(ControlChars.NullChar, 261)
        Dim info As Integer = dRFLoadMeth(resultBlockHandle, methodTitle, methodTitle.Length, 0, methodTitle, 0)
        If info >= 0 Then
            methodTitle = New String(ControlChars.NullChar, 261)
            methodText = New String(ControlChars.NullChar, info + 1)
            info = dRFLoadMeth(resultBlockHandle, methodTitle, methodTitle.Length, 0, methodText, methodText.Length)
            ' If either call returns a negative result, the title and method keep their
            ' previous values.
            If info >= 0 Then
                _method = methodText.Substring(0, info)
                _title = methodTitle.Substring(0, methodTitle.IndexOf(ControlChars.NullChar))
            End If
        End If
    End Sub

End Class
