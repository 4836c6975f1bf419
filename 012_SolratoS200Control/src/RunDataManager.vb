Public Class ResultFileReferenceCounter
    Private Class ReferenceCounter
        Private _resultFile As Data.ControlDataManagement.DataManager
        Public referenceCount As Integer = 0

        Public Sub New(ByVal resultFile As Data.ControlDataManagement.DataManager)
            Me._resultFile = resultFile
            ' Creating the counter counts as the first reference.
            Me.referenceCount = 1
        End Sub

        Public Sub Increment()
            Me.referenceCount += 1
        End Sub

        Public Sub Decrement()
            Me.referenceCount -= 1
            ' The count may reach 0 but never below it.
            If Me.referenceCount < 0 Then
                Throw New ControlSoftwareException(ControlSoftwareExceptionType.NegativeResultFileReferenceCounter)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' One table shared by the whole process; an entry exists only while its count is above zero.
    ''' </summary>
    Private Shared _resultFileHashtable_st As New Hashtable

    Public Shared Sub AddReference(ByVal resultFile As Data.ControlDataManagement.DataManager)
        If resultFile Is Nothing Then
            Throw New ControlSoftwareException(ControlSoftwareExceptionType.ResultFileNullReference)
        End If
        ' The first AddReference for a file creates its counter at 1, and each later call adds
        ' one.
        If ResultFileReferenceCounter._resultFileHashtable_st.Contains(resultFile) Then
            CType(ResultFileReferenceCounter._resultFileHashtable_st(resultFile), ResultFileReferenceCounter.ReferenceCounter).Increment()
        Else
            ResultFileReferenceCounter._resultFileHashtable_st.Add(resultFile, New ResultFileReferenceCounter.ReferenceCounter(resultFile))
        End If
    End Sub

    Public Shared Function RemoveReference(ByVal resultFile As Data.ControlDataManagement.DataManager) As Integer
        Dim remainingReferences As Integer
        ' A null file touches no counter and returns the default of 0.
        If (resultFile Is Nothing) Then remainingReferences = 0 : Exit Function


        If ResultFileReferenceCounter._resultFileHashtable_st.Contains(resultFile) Then ' will close result file AND remove reference to it
            Dim RFReferenceCounter As ResultFileReferenceCounter.ReferenceCounter
            RFReferenceCounter = CType(ResultFileReferenceCounter._resultFileHashtable_st(resultFile), ResultFileReferenceCounter.ReferenceCounter)
            RFReferenceCounter.Decrement()
            If RFReferenceCounter.referenceCount = 0 Then
                ' no more references -> close file, remove from reference hash table
                resultFile.CloseFile()
                ResultFileReferenceCounter._resultFileHashtable_st.Remove(resultFile)
            End If
            ' The counter object is still held here after removal, so a fully released file
            ' returns 0.
            remainingReferences = RFReferenceCounter.referenceCount
        Else
            ' Releasing a file that was never added, or was already fully released, throws instead
            ' of returning 0.
            Throw New ControlSoftwareException(ControlSoftwareExceptionType.ResultFileReferenceCounterNotFound)
        End If


        Return remainingReferences

    End Function

    ''' <summary>
    ''' Private so the class is only used through its shared members.
    ''' </summary>
    Private Sub New()
        'only static members no constructor needed
    End Sub

End Class


Public Class RunDataManager

    Inherits Data.ControlDataManagement.DataManager
    Private _runType As ApplicationManagement.RunType
    Public ReadOnly Property RunType() As ApplicationManagement.RunType
        Get
            Return _runType
        End Get
    End Property

    ' Store current state of MDL Method so it can be restored when RunState ends
    Private _mdlMethodSaved As Boolean
    Private _mdlMethodTitle As String
    Private _mdlMethodFileName As String
    Private _mdlMethodText As String
    Private _mdlMethodDirty As Boolean

    Public Sub New(ByVal runType As ApplicationManagement.RunType)
        MyBase.New("Solrato S200 Control Software", Product.applicationVersion_gb)
        Dim Modifier As Data.ControlDataManagement.DataModifier
        Modifier = GetDataModifier()
        _runType = runType
        'Computer name & software version for define system performance
        Modifier.SetEnvironmentVariable(Data.DataManagementBase.EnvironmentVariableKeys.SystemComponentName, "Solrato S200 Control Software")
        Modifier.SetEnvironmentVariable(Data.DataManagementBase.EnvironmentVariableKeys.SystemComponentVersion, Product.applicationVersion_gb)

        If SharedModules.InstalledAddonPackages.GxpPackagedInstalled Then
            'See if Package is enabled.
            'The environment variables need to be changed, if more Packages are added.
            'GxP-Package *Soft is set.
            Modifier.SetEnvironmentVariable(Data.DataManagementBase.EnvironmentVariableKeys.AddonPackage, "1")
            If SharedModules.InstalledAddonPackages.GxpPackagedInstalled Then
                'GxP-Package *Session Variable to mark it as enabled
                Modifier.SetEnvironmentVariable(Data.DataManagementBase.EnvironmentVariableKeys.AddonPackageName.ToString() & "1", "GxP Package")
            End If
        End If

        ' Stored as the numeric value of the level, so a level of 2 becomes "2".
        Modifier.SetEnvironmentVariable(Data.DataManagementBase.EnvironmentVariableKeys.ServiceModeEnabled, CInt(StateManager.Instance.ServiceModeLevel).ToString)

        SoftwareUpdates.SaveUpdatesInformationInResultFile(Me)

    End Sub

    Public Function PrepareForRun(ByVal fileName As String) As Boolean

        Dim rf As Data.ControlDataManagement.DataManager = mainForm_gb.GetResultFile()
        If Not (rf Is Nothing) Then
            ' The comparison ignores case, so paths differing only in letter case count as the
            ' same file.
            If (String.Compare(rf.FileName, fileName, True) = 0) Then
                'should never happen
                'If a GxP user attempts to save as a file name that is the same as an open results file
                'and given at time was thought to have handled the save differently.  The code has now
                'been corrected, but now I am adding still an additional safeguard to make sure users
                'setting the current open results file as the far file cannot overwrite its own file.
                If SharedModules.InstalledAddonPackages.GxpPackagedInstalled Then
                    Throw New ControlSoftwareException(ControlSoftwareExceptionType.GxPResultFileOverwriteAttempt)
                Else
                    'the result file type is a match with an already open Control Software Results File so force it's close
                    mainForm_gb.CloseAnyResultFileWithoutQuestions()
                    ' Name of file seems to imply more complex code than needed here.
                End If
            End If
        End If

        Dim resFile As New System.IO.FileInfo(fileName)

        ' The directory is stored before saving, so it is remembered even if the save fails.
        S200Settings.ResultFileDirectory = resFile.DirectoryName

        Try
            SaveResultFileAs(fileName)
            'save the last name and file type selected in the settings file.
            mainForm_gb.AddRecentFile(fileName)
            Return True
        Catch e As Data.ControlDataManagement.FileIOException

            ' Only these four I/O failures are shown to the user and give False; any other type is
            ' rethrown.
            Select Case e.Type
                Case Data.ControlDataManagement.FileIOExceptionType.FileLocked
                    ' check that is permission denied, was introduced after error XR107_E_0059 was created
                    MyMessageBox.Show(MessageResourceId.FileLocked_OnSave, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case Data.ControlDataManagement.FileIOExceptionType.UnauthorizedAccess
                    MyMessageBox.Show(MessageResourceId.UnauthorizedFileAccess, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case Data.ControlDataManagement.FileIOExceptionType.StorageMediaFullOrDamaged
                    MyMessageBox.Show(MessageResourceId.DiskFull_OnSave, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case Data.ControlDataManagement.FileIOExceptionType.StorageMediaWriteProtected
                    MyMessageBox.Show(MessageResourceId.IOExceptionTheDiskIsReadOnly, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case Else
                    Throw
            End Select
            Return False
        Catch ex As Exception
            ' All other file save exceptions.
            Throw
        End Try
    End Function

    Public Function PrepareForRun(ByVal parentForm As Form) As Boolean

        Dim resultFileName As String = Nothing

        ' Select file name and prepare result file
        Try

            ' Only an exception repeats the dialog; cancel closes this result file and returns
            ' False, and a handled save error also ends the loop with False.
            Do
                If DisplaySaveResultFileDialog(parentForm, resultFileName) <> DialogResult.OK Then
                    CloseFile()
                    Return False
                End If

                Try
                    Return PrepareForRun(resultFileName)
                Catch ex As Exception
                    ExceptionDialogBox.ShowDialog(parentForm, ex)
                End Try

            Loop
        Catch ex As Exception
            ' Catches exceptions from the dialog itself, which the inner handler does not cover.
            ExceptionDialogBox.ShowDialog(parentForm, ex)
        End Try

        Return False

    End Function


    Public Sub AddMethod(ByVal title As String, ByVal method As String)
        GetDataModifier.AddMethod(title, method)
    End Sub

    ' Use this to temporarily save method and restore it when the RunState is ended.
    Public Sub SaveMDLMethodSoItCanRestored(ByVal title As String, ByVal fileName As String, ByVal methodText As String, ByVal dirty As Boolean)
        ' Only one method is kept; a later call replaces the earlier one.
        _mdlMethodSaved = True
        _mdlMethodTitle = title
        _mdlMethodFileName = fileName
        _mdlMethodText = methodText
        _mdlMethodDirty = dirty
    End Sub

    ' Call this to restore a method after the RunState is ended.
    Public Sub RestoreAnySavedMDLMethod()
        ' Nothing is shown unless a method was saved first.
        If _mdlMethodSaved Then
            Dim methodForm As New MethodForm
            methodForm.ShowRestoredMethod( _
                mainForm_gb, _
                _mdlMethodFileName, _
                _mdlMethodTitle, _
                _mdlMethodText, _
                _mdlMethodDirty)
        End If
    End Sub
End Class
