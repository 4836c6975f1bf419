Imports System.IO
Imports System.Threading
Imports Solrato.Data.ControlDataManagement
Imports Solrato.S200.Control.InstrumentManagement

''' <summary>
''' A job of a test assembly, run as a program of its own from bin/ (mono bin/X.Tests.dll arguments):
''' its start folder (Application.StartupPath) is bin/ as the program's, it has its own singletons and
''' message loop, and a dialog left open ends with its process. Holds the lines it prints ("name=value").
''' </summary>
Public Class Job
    Public ReadOnly Lines As New List(Of String)
    ''' <summary>The program's exit code; -1 when it was stopped after its time.</summary>
    Public ReadOnly ExitCode As Integer = -1

    ''' <param name="speed">S200_INSTRUMENT_SPEED for the simulated instrument, or Nothing.</param>
    ''' <param name="tempFolder">The job's temp folder, where the simulated instrument keeps its state per
    ''' port; Nothing gives it a new one, an instrument of its own.</param>
    ''' <param name="program">The test assembly to start, or Nothing for this one in bin/.</param>
    Public Sub New(ByVal arguments As String, ByVal speed As String, ByVal seconds As Integer, Optional ByVal tempFolder As String = Nothing, Optional ByVal program As String = Nothing)
        program = If(program, GetType(Job).Assembly.Location)
        Dim start As New ProcessStartInfo("mono", """" & program & """ " & arguments) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = Path.GetDirectoryName(program)}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        If speed IsNot Nothing Then start.EnvironmentVariables("S200_INSTRUMENT_SPEED") = speed
        start.EnvironmentVariables("TMPDIR") = If(tempFolder, Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "Job" & Guid.NewGuid().ToString("N"))).FullName)
        Using run As Process = Process.Start(start)
            Dim output As Tasks.Task(Of String) = run.StandardOutput.ReadToEndAsync()
            If run.WaitForExit(seconds * 1000) Then
                ExitCode = run.ExitCode
            Else
                run.Kill()
            End If
            Lines.AddRange(output.Result.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries))
        End Using
    End Sub

    Public Function Values(ByVal name As String) As List(Of String)
        Return Lines.Where(Function(line) line.StartsWith(name & "=")).Select(Function(line) line.Substring(name.Length + 1)).ToList()
    End Function

    ''' <summary>The lines of a job that has to end by itself with exit code 0; the fact fails otherwise.</summary>
    Public Shared Function Run(ByVal arguments As String, ByVal speed As String, ByVal seconds As Integer) As List(Of String)
        Dim job As New Job(arguments, speed, seconds)
        Assert.True(job.ExitCode = 0, "job " & arguments & " ended with " & job.ExitCode & ": " & String.Join(vbLf, job.Lines))
        Return job.Lines
    End Function
End Class

''' <summary>What the jobs do as the main program does, inside their own process.</summary>
Public Module JobSupport

    ''' <summary>Pumps messages until the condition holds or the seconds have passed.</summary>
    Public Sub WaitUntil(ByVal condition As Func(Of Boolean), ByVal seconds As Integer)
        Dim deadline As Date = Now.AddSeconds(seconds)
        While Not condition() AndAlso Now < deadline
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    Public Sub Pump(ByVal seconds As Integer)
        WaitUntil(Function() False, seconds)
    End Sub

    ''' <summary>Connects to the simulated instrument on COM1, waits until it is ready and prints the connection state.</summary>
    Public Function ConnectInstrument() As InstrumentManager
        Dim manager As InstrumentManager = InstrumentManager.Instance
        manager.ConnectToInstrument(1)
        WaitUntil(Function() manager.InstrumentState.InstrumentConnectionState = ConnectionState.READY, 60)
        Console.WriteLine("connection=" & manager.InstrumentState.InstrumentConnectionState.ToString())
        Return manager
    End Function

    ''' <summary>A new result file for a run, saved under the name given.</summary>
    Public Function NewResultFile(ByVal fileName As String) As DataManager
        Dim data As New DataManager(GetType(Job).Assembly.GetName().Name, "1.0")
        data.SaveResultFileAs(fileName)
        Return data
    End Function

    ''' <summary>Closes a run's result file and opens it again, as the result windows read it.</summary>
    Public Function ReopenResultFile(ByVal data As DataManager) As DataManager
        Dim fileName As String = data.FileName
        data.CloseFile()
        Dim result As New DataManager(GetType(Job).Assembly.GetName().Name, "1.0")
        result.OpenResultFile(fileName)
        Return result
    End Function

    ''' <summary>Prints the report points of the first cycle's curves ("reportPoint=flow cell:name").</summary>
    Public Sub PrintReportPoints(ByVal reader As DataReader)
        For Each curve As CurveItem In reader.GetCurves(New DataSelection("1"))
            For Each point As ReportPointItem In curve.ReportPoints
                Console.WriteLine("reportPoint=" & curve.FlowCell & ":" & point.Name)
            Next
        Next
    End Sub

End Module
