' Moves text between this application's data folder and the instrument, using a local temp file
' that the communication link transfers. DownloadFile writes the text to the temp file and then
' starts the link's transfer. UploadFile starts the transfer first and reads the temp file
' afterwards. Both block the caller by polling the link's Busy flag, then turn a nonzero exit code
' into an InstrumentManagerException and delete the temp file only on success.
Option Strict On
Option Explicit On 
Imports System
Imports System.IO
Imports System.Threading
Imports Solrato.S200.Control.Framework
Imports System.Runtime.CompilerServices
Imports System.Text

Public Class InstrumentFileHandler
#Region "Variables"
    ''' <summary>
    ''' The same link object is handed out by GetCommunicationLink, so callers share the link these
    ''' transfers use.
    ''' </summary>
    Private WithEvents _fileCommunicationLink As BCommunicationLink = New BCommunicationLink
#End Region

#Region "Methods"
    Public Sub New()
    End Sub

#Region "Friend (Microsoft) Methods"
    Friend Function GetCommunicationLink() As BCommunicationLink
        Return _fileCommunicationLink
    End Function

    Friend Sub DownloadFile(ByVal filename As String, ByVal data As String)
        Dim writer As StreamWriter = Nothing
        ' The file name is appended directly, with no separator inserted, so the folder path must
        ' already end with one.
        Dim fullPathFileName As String = InstrumentManager.Instance.PathToApplicationData & filename

        ' make sure the file doesn't already exist
        File.Delete(fullPathFileName)

        Try
            writer = File.CreateText(fullPathFileName)
            writer.Write(data)
        Catch ex As SystemException
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.UnableToAccessTempFile, ex)
        Finally
            ' Closing in Finally releases the handle even when the write fails, so the link never
            ' starts on a file still held open.
            If writer IsNot Nothing Then
                writer.Close()
            End If
        End Try

        ' The local temp path comes first and the instrument-side name second; UploadFile passes
        ' them in the opposite order.
        _fileCommunicationLink.DownloadText(fullPathFileName, filename, False)

        ' There is no timeout, so this waits as long as Busy stays true; DoEvents keeps the UI
        ' thread processing messages meanwhile.
        While _fileCommunicationLink.Busy
            ' Release some cpu
            Thread.Sleep(50)

            ' allow events to happen
            System.Windows.Forms.Application.DoEvents()
        End While

        ' On a nonzero code the method throws before the delete below, so the temp file is left on
        ' disk.
        If Not _fileCommunicationLink.LastExitcode() = 0 Then
            Dim tmp As InstrumentException = New InstrumentException(_fileCommunicationLink.LastExitcode)

            Throw New InstrumentManagerException(InstrumentManagerExceptionType.FailedToDownloadInstrumentFile, tmp)
        End If

        ' delete the temp file
        File.Delete(fullPathFileName)
    End Sub

    Friend Function UploadFile(ByVal filename As String) As String
        Dim data As StringBuilder = New StringBuilder
        Dim fullPathFileName As String = InstrumentManager.Instance.PathToApplicationData & filename

        _fileCommunicationLink.UploadText(filename, fullPathFileName, False)

        While _fileCommunicationLink.Busy
            ' Release some cpu
            Thread.Sleep(50)

            ' allow events to happen
            System.Windows.Forms.Application.DoEvents()
        End While

        If Not _fileCommunicationLink.LastExitcode() = 0 Then
            Dim tmp As InstrumentException = New InstrumentException(_fileCommunicationLink.LastExitcode)

            Throw New InstrumentManagerException(InstrumentManagerExceptionType.FailedToUploadInstrumentFile, tmp)
        End If

        ' read the temp file
        Try
            ' In the inner handler, read failures are wrapped once, and the outer handler rethrows
            ' them unchanged; only failures opening the file are wrapped by the outer handler.
            Dim reader As StreamReader = File.OpenText(fullPathFileName)

            Try
                data.Append(reader.ReadToEnd)
            Catch ex As Exception
                Throw New InstrumentManagerException(InstrumentManagerExceptionType.UnableToAccessTempFile, ex)
            Finally
                reader.Close()
            End Try
        Catch ex As InstrumentManagerException
            Throw
        Catch ex As Exception
            Throw New InstrumentManagerException(InstrumentManagerExceptionType.UnableToAccessTempFile, ex)
        End Try

        ' delete the temp file
        File.Delete(fullPathFileName)

        Return data.ToString
    End Function
#End Region

#End Region
End Class
