''' <summary>
''' Keeps a list of saved sample-data file names in the application settings, ordered oldest first,
''' and writes DataSets to XML files whose names go into that list. SaveDataSetToXML creates the
''' settings collection if it is missing. It then calls AddFileToListOfFiles, which moves the name
''' to the end and makes room in a full list: first by pruning names of files no longer on disk,
''' then by dropping the oldest entry. GetLatestSavedFileName reads the last entry. The new list is
''' only assigned to My.Settings; nothing in this class saves the settings.
''' </summary>
Public NotInheritable Class SavedFileHandler
    Private Sub New()

    End Sub

    Public Shared ReadOnly Property GetLatestSavedFileName As String
        Get
            Dim strReturn As String
            ' A null or empty list yields String.Empty rather than an exception.
            If My.Settings.FileNames IsNot Nothing AndAlso My.Settings.FileNames.Count > 0 Then
                strReturn = My.Settings.FileNames(My.Settings.FileNames.Count - 1)
            Else
                strReturn = String.Empty
            End If
            Return strReturn
        End Get
    End Property
    Public Shared Function SaveDataSetToXML(ds As DataSet) As Boolean
        ' The XML goes next to the argument file, so "data.xml" becomes "data.xml.sampledata".
        Dim xmlFileName As String = ProgramSettings.ArgumentFilePath & ".sampledata"
        If ds Is Nothing Then
            Throw New ArgumentException("Internal error occured" & Environment.NewLine & _
                                        "Argument ds has no value in method ""SaveDataSetToXML""")
        End If

        If My.Settings.FileNames Is Nothing Then
            My.Settings.FileNames = New Specialized.StringCollection
        End If


        ' The name is recorded before writing, so if WriteXml throws, the list still holds it.
        AddFileToListOfFiles(xmlFileName)
        ds.WriteXml(xmlFileName)
        Return True
    End Function

    Public Shared Sub CleanUpList()
        Dim lstIndexToRemove As List(Of Integer) = Nothing
        Dim strcolNewList As Collections.Specialized.StringCollection = Nothing
        Try
            Dim strcolFileNames As Specialized.StringCollection = My.Settings.FileNames
            lstIndexToRemove = New List(Of Integer)
            strcolNewList = New Specialized.StringCollection

            For counter As Integer = 0 To (strcolFileNames.Count - 1)
                If (Not IO.File.Exists(strcolFileNames.Item(counter))) Then
                    lstIndexToRemove.Add(counter)
                End If

            Next

            Dim startIndex As Integer
            ' The start index counts back from the newest entry to keep up to ten entries plus
            ' room for the missing ones. With 10 names the result is 0, so every existing file is
            ' kept. With 15 names and 1 missing, (14 - 10) - 1 = 3.
            startIndex = Math.Max(((strcolFileNames.Count - 1) - (MAX_NUMBER_OF_SAVED_FILE_NAMES)) - (lstIndexToRemove.Count), 0)

            For i As Integer = startIndex To strcolFileNames.Count - 1
                If (Not lstIndexToRemove.Contains(i)) Then
                    strcolNewList.Add(strcolFileNames.Item(i))
                End If
            Next

            strcolFileNames = Nothing
            My.Settings.FileNames = strcolNewList
        Finally
            If (lstIndexToRemove IsNot Nothing) Then
                lstIndexToRemove = Nothing
            End If
            If (strcolNewList IsNot Nothing) Then
                strcolNewList = Nothing
            End If
        End Try

    End Sub

    Public Shared Sub RemoveFirstFileInList()
        Dim strcolNewList As Collections.Specialized.StringCollection = Nothing
        Try
            Dim strcolFileNames As Specialized.StringCollection = My.Settings.FileNames
            strcolNewList = New Specialized.StringCollection

            ' Starting at 1 drops index 0, the oldest entry. An empty list stays empty.
            For i As Integer = 1 To strcolFileNames.Count - 1
                strcolNewList.Add(strcolFileNames.Item(i))
            Next

            strcolFileNames = Nothing
            My.Settings.FileNames = strcolNewList
        Finally
            If (strcolNewList IsNot Nothing) Then
                strcolNewList = Nothing
            End If
        End Try
    End Sub

    Private Shared Sub AddFileToListOfFiles(fileName As String)
        ' Removing an existing copy first moves a re-saved name to the end instead of listing it
        ' twice.
        My.Settings.FileNames.Remove(fileName)
        If (My.Settings.FileNames.Count = MAX_NUMBER_OF_SAVED_FILE_NAMES) Then
            CleanUpList()
        End If

        ' This second check runs only when pruning removed nothing, so the oldest name is dropped
        ' just when all listed files still exist.
        If (My.Settings.FileNames.Count = MAX_NUMBER_OF_SAVED_FILE_NAMES) Then
            RemoveFirstFileInList()
        End If

        My.Settings.FileNames.Add(fileName)
    End Sub

    ''' <summary>
    ''' Caps how many file names the list holds before entries are pruned or dropped.
    ''' </summary>
    Private Const MAX_NUMBER_OF_SAVED_FILE_NAMES As Integer = 10

End Class
