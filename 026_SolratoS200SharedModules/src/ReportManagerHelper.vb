' Writes DWORD 1 to two registry values, named for missing OS and framework support signalling,
' under a current-user key built from the running executable's name in upper case.
Imports Microsoft.Win32
Imports System.IO

Public Module ReportManagerHelper
    Private Const _KEY_FORMAT As String = "HKEY_CURRENT_USER\Software\combit\CMBTCTL\{0}\MessageBox.Default"

    Private Const _VALUE_OS_NAME As String = "MissingOSSupportSignaled"
    Private Const _VALUE_FRAMEWORK_NAME As String = "MissingFrameworkSupportSignaled"


    Public Sub AddRegistryKeys()
        ' For an executable at "C:\apps\Viewer.exe", the key segment becomes "VIEWER".
        Dim mainModuleFileName As String = Path.GetFileNameWithoutExtension(Process.GetCurrentProcess().MainModule.FileName)

        Dim completeKey As String = String.Format _
            (_KEY_FORMAT, mainModuleFileName.ToUpperInvariant())

        SetValueTo1(completeKey, _VALUE_OS_NAME)
        SetValueTo1(completeKey, _VALUE_FRAMEWORK_NAME)
    End Sub

    Private Sub SetValueTo1(ByVal keyName As String, ByVal valueName As String)
        Dim value As Object = Registry.GetValue(keyName, valueName, Nothing)
        ' The value is written only when it is absent, is not an Integer or is not 1, so repeated
        ' calls leave a correct value alone. Write failures are swallowed.
        If (value Is Nothing OrElse Not TypeOf (value) Is Integer OrElse CInt(value) <> 1) Then
            Try
                Registry.SetValue(keyName, valueName, 1, RegistryValueKind.DWord)

            Catch
                'Ignore any exception because of lack of user rights.
            End Try
        End If
    End Sub

End Module
