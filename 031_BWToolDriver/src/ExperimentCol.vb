' Keeps a name-keyed collection of experiment items, each loaded with its stored run time from the
' wizard definition ini file. Add creates an item or refreshes an existing one. The setters and
' GetStartTime reach items through Item. GetRunTime totals the times of included, unfinished
' items. Save writes every item's time back to the file.
Option Strict Off
Option Explicit On
Imports Solrato.S200.Control.ApplicationManagement

Friend Class ExperimentCol
    Implements IEnumerable
    Dim col_lc As Collection

    Public Sub New()
        col_lc = New Collection
    End Sub

    Public Sub Save()
        Dim Experiment As ExperimentItem
        ' Save writes through a separate IniFile opened on the same file name as the shared
        ' definition.
        Dim IniFile As Solrato.IO.IniFile = _
                          New Solrato.IO.IniFile([Global].wizardDefinition_gb.IniFile.FileName, _
                          True)
        Try

            ' Each item writes key "Time" in section name & ":Time", the same place Add reads
            ' from, so a saved time is picked up by a later Add of that name.
            For Each Experiment In col_lc
                IniFile.SetString(Experiment.szName & ":Time", _
                                  "Time", _
                                  CStr(Experiment.lTime))
            Next

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Public Function GetRunTime() As Integer
        Try
            Dim Experiment As ExperimentItem
            Dim lRunTime As Integer

            For Each Experiment In col_lc
                If Experiment.bInclude And Not Experiment.bFinished Then
                    ' A negative time, such as Add's default of -1 when none is stored, makes the
                    ' total unknown, so -1 is returned at once; included items with 30 and -1 give
                    ' -1.
                    If Experiment.lTime < 0 Then
                        GetRunTime = -1
                        Exit Function
                    End If

                    ' Excluded or finished items add nothing; included unfinished items with 30
                    ' and 45 give 75.
                    lRunTime = lRunTime + Experiment.lTime
                End If
            Next

            GetRunTime = lRunTime

        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function

    Public Sub Add(ByVal szName As String, _
                   Optional ByVal bInclude As Boolean = False)
        Dim Experiment As New ExperimentItem

        Try
            Experiment.szName = szName
            Experiment.lTime = [Global].wizardDefinition_gb.IniFile.GetInteger(Experiment.szName & ":Time", _
                                                           "Time", _
                                                           -1)
            Experiment.bInclude = bInclude
            Experiment.bFinished = False
            ' The name is the collection key, so adding a name already present throws.
            col_lc.Add(Experiment, szName)
        Catch
            ' For an existing name, the item keeps its time and start time; only the include flag
            ' is replaced and the finished flag cleared.
            Item(szName).bInclude = bInclude
            Item(szName).bFinished = False
        End Try
    End Sub

    Public Sub SetStartTime(ByVal szName As String, ByVal time As Date)
        Try
            Item(szName).startTime = time
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub
    Public Function GetStartTime(ByVal szName As String) As Date
        Try
            GetStartTime = Item(szName).startTime
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Function

    Public Sub SetExperimentTime(ByVal szName As String, ByVal lTime As Integer)
        Try
            Item(szName).lTime = lTime
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Index is untyped, so Collection.Item treats it as a string key or a 1-based position; an
    ''' unknown key throws.
    ''' </summary>
    Public Function Item(ByVal Index) As ExperimentItem
        Item = CType(col_lc.Item(Index), ExperimentItem)
    End Function

    ' Needed to get VB syntax "For Each Experiment In col_lc"
    Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = col_lc.GetEnumerator()
    End Function

End Class
