' Prefixes text with a hash of its content, and later strips that prefix and can check it, so
' changed text is detected. The stored form is the hash, a line feed, then the original text.
' Because RemoveHashFromString splits at the first line feed, the text itself may contain line
' feeds.
Imports System.Text
Imports System.Security.Cryptography

Friend Class HashKeyManager

    Public Sub New()
    End Sub

    Friend Shared Function AddHashToString(ByVal stringToHash As String) As String

        Dim hashKey As String = GenerateHash(stringToHash)
        Return hashKey + ControlChars.Lf + stringToHash

    End Function

    Friend Shared Function RemoveHashFromString(ByVal stringToVerify As String, _
                   ByVal verifyHash As Boolean) As String

        Dim firstLFPosition As Integer = stringToVerify.IndexOf(ControlChars.Lf)
        ' Text without any line feed has no hash prefix and is reported as a mismatch.
        If firstLFPosition < 0 Then
            Throw New PublishedProcedureManagementException(PublishedProcedureManagementExceptionType.HashKeyDoNoMatch)
        End If
        Dim hash As String = stringToVerify.Substring(0, firstLFPosition)
        Dim stringWithoutHash As String = stringToVerify.Substring(firstLFPosition + 1)

        ' With verifyHash False, the prefix is dropped unchecked.
        If verifyHash Then

            If Not hash.Equals(GenerateHash(stringWithoutHash)) Then
                Throw New PublishedProcedureManagementException(PublishedProcedureManagementExceptionType.HashKeyDoNoMatch)
            End If
        End If

        Return stringWithoutHash
    End Function
    Private Shared Function GenerateHash(ByVal text As String) As String

        Dim SHhash As New SHA256Managed
        Dim bytes As Byte() = New UnicodeEncoding().GetBytes(text)
        ' Keeps only the first 8 bytes of the SHA-256 digest of the UTF-16 text, read as a signed
        ' Int64 in machine byte order, so the hash is a decimal string that may start with a minus
        ' sign.
        Return BitConverter.ToInt64(SHhash.ComputeHash(bytes), 0).ToString

    End Function

End Class
