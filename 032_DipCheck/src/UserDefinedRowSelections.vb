Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Windows.Forms

''' <summary>
''' Class to store user defined row select data.
''' </summary>
Public Class UserDefinedRowSelections
    Implements ICloneable

#Region " Class memebers "
    Private _instrumentType As String 'do not serialise this member.
    Private _selections As List(Of RowSelection) = Nothing
    Private Const DataFileSuffix As String = "DetectorView.xml"
    Private Const AppDataDirectory = "AppData"
    Private _isPersisted As Boolean = True
    Private _reasonNotPersisted As String = ""
#End Region

#Region " Class constructors "
    Public Sub New()
        ' Do not use this constructor. It is needed only for serialisation. This is not good programming practice but reflects the function of the serialisation classes that need a default constructor.
        _instrumentType = Nothing
    End Sub

    Public Sub New(ByVal instrumentType As String)
        _instrumentType = instrumentType
        ' The comparison ignores case. Each check tests the argument as passed, not the already
        ' mapped value.
        If String.Compare(instrumentType, "SPRAC", True) = 0 Then
            ' This defends DV against using working directories that are built under 1.0 programme versions.
            ' Under version 1, the instrument type was stored for the A100 as SPRAC existing working directories
            ' have, in most cases, a deprecated value from version 1.
            _instrumentType = "A100"
        End If
        If String.Compare(instrumentType, "SOLRATO3D", True) = 0 Then
            ' This defends DV against using working directories that are built under 1.0 programme versions.
            ' Under version 1, the instrument type was stored for the T100 as 3D, existing working directories
            ' have, in most cases, a deprecated value from version 1.
            _instrumentType = "T100"
        End If
        If String.Compare(instrumentType, "SOLRATO3D", True) = 0 Then
            ' This defends DV against using working directories that are built under 1.0 programme versions.
            ' Under version 1, the instrument type was stored for the X100 as 3D, existing working directories
            ' have, in most cases, a deprecated value from version 1.
            _instrumentType = "X100"
        End If
        _selections = New List(Of RowSelection)
        _isPersisted = True
        _reasonNotPersisted = ""
        Dim appDataFile As String = Me.GetAppDataFile()

        If appDataFile Is Nothing Then
            _reasonNotPersisted = "The AppData directory can not be found." & Environment.NewLine & "Any changes to the user defined row selections will be lost when closing Detector View." & Environment.NewLine
            _isPersisted = False
        End If

        ' Creating an empty file here lets GetFromStorage open it with FileMode.Open. Only an
        ' access-rights failure switches to in-memory storage; other exceptions reach the caller.
        If _isPersisted = True AndAlso Not File.Exists(appDataFile) Then
            Try
                Dim newFile As FileStream = File.Create(appDataFile)
                newFile.Close()
            Catch ex As UnauthorizedAccessException
                _reasonNotPersisted = "You do not have sufficient access rights to file" & Path.GetFileName(appDataFile) & "." & Environment.NewLine & "Any changes to the user defined row selections will be lost when closing Detector View." & Environment.NewLine
                _isPersisted = False
            End Try
        End If

        If _isPersisted = True AndAlso File.Exists(appDataFile) AndAlso (File.GetAttributes(appDataFile) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
            _reasonNotPersisted = "The file " & Path.GetFileName(appDataFile) & " is readonly." & Environment.NewLine & "Any changes to the user defined row selections will be lost when closing Detector View." & Environment.NewLine
            _isPersisted = False
        End If
    End Sub
#End Region

    Public ReadOnly Property IsPersisted() As Boolean
        Get
            Return _isPersisted
        End Get
    End Property

    Public ReadOnly Property ReasonNotPersisted() As String
        Get
            Return _reasonNotPersisted
        End Get
    End Property

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' The constructor repeats the folder and file checks for the copy. Each RowSelection is
        ' cloned so the copy shares no items with the original.
        Dim copy As New UserDefinedRowSelections(Me._instrumentType)
        For Each rowSelection As RowSelection In Me.Items
            copy.Items.Add(CType(rowSelection.Clone(), RowSelection))
        Next
        Return copy
    End Function

#Region "Properties"
    Public Property Instrument() As String
        Get
            Return _instrumentType
        End Get
        Set(ByVal Value As String)
            _instrumentType = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the collection of user defined row selections.
    ''' </summary>
    Public Property Items() As List(Of RowSelection)
        Get
            Return _selections
        End Get
        Set(ByVal Value As List(Of RowSelection))
            _selections = Value
        End Set
    End Property
#End Region

#Region " File storage methods "
    ''' <summary>
    ''' Method to read user defined row selection data from persistant storage.
    ''' </summary>
    Public Function GetFromStorage() As UserDefinedRowSelections
        Dim selections As UserDefinedRowSelections = Nothing

        If Me._isPersisted Then
            Dim filename As String = Me.GetAppDataFile()

            If filename Is Nothing Then
                ' This is cleared before the throw so that later reads and saves on this instance
                ' use the shared in-memory copy.
                Me._isPersisted = False
                Throw New InvalidOperationException("There is a problem with the AppData file. If you make any changes to the user defined row selections the changes will not be saved for the next session.")
            End If

            Dim serial As New XmlSerializer(GetType(UserDefinedRowSelections))

            Using sr As New FileStream(filename, FileMode.Open)
                ' A zero-length file, such as the one the constructor creates, gives a fresh
                ' instance instead of being deserialised, because deserialising an empty stream
                ' throws.
                If sr.Length > 0 Then
                    Dim settings As New XmlReaderSettings()
                    ' Prohibiting DTDs and clearing the resolver stops the file from loading DTDs
                    ' or external resources while it is read.
                    settings.DtdProcessing = DtdProcessing.Prohibit
                    settings.XmlResolver = Nothing
                    Using reader As XmlReader = XmlReader.Create(sr, settings)
                        selections = CType(serial.Deserialize(reader), UserDefinedRowSelections)
                    End Using
                Else
                    selections = New UserDefinedRowSelections(Me._instrumentType)
                End If
                sr.Close()
            End Using
        Else
            If _memory Is Nothing Then
                selections = New UserDefinedRowSelections(_instrumentType)
            Else
                ' Returning a clone means edits by the caller only reach memory through
                ' SaveToStorage.
                selections = CType(_memory.Clone, UserDefinedRowSelections)
            End If
        End If

        'Make sure there are at least 3 items in the collection
        For i As Integer = selections.Items.Count To 2
            ' Pads the list to at least three entries, naming each new one by its one-based
            ' position. Example: one stored selection gets two new ones named "2" and "3"; three
            ' or more are left as they are.
            selections.Items.Add(New RowSelection)
            selections.Items(i).Name = (i + 1).ToString
        Next

        Return selections
    End Function

    ''' <summary>
    ''' Method to write user defined row selection data to persistant storage.
    ''' </summary>
    Public Sub SaveToStorage()
        If Me._isPersisted Then
            Dim serial As New XmlSerializer(GetType(UserDefinedRowSelections))
            Dim filename As String = Me.GetAppDataFile()

            ' The StreamWriter replaces the whole file on every save.
            Using sw As New StreamWriter(filename)
                serial.Serialize(sw, Me)
                sw.Close()
            End Using
        Else
            ' The copy is Shared, so it survives for the whole process across instances. Cloning
            ' keeps later edits to this instance out of it.
            _memory = CType(Me.Clone, UserDefinedRowSelections)
        End If

    End Sub

    ''' <summary>
    ''' Walks up from the startup folder and returns the first ancestor's AppData subfolder.
    ''' Example: for a startup path of C:\X\bin\Debug with C:\X\AppData present, it returns
    ''' C:\X\AppData. It returns Nothing once the drive root has been checked.
    ''' </summary>
    Private Shared Function GetAppDataDir() As String
        Dim appDir As DirectoryInfo = New DirectoryInfo(Application.StartupPath)
        Dim candidateCount As Integer
        Do
            candidateCount = appDir.GetDirectories(AppDataDirectory, SearchOption.TopDirectoryOnly).Length
            If candidateCount = 1 Then
                Return Path.Combine(appDir.FullName, AppDataDirectory)
            End If
            appDir = appDir.Parent
        Loop While Not (appDir Is Nothing)
        Return Nothing
    End Function

    Private Function GetAppDataFile() As String
        Dim appDataDir As String = GetAppDataDir()

        If appDataDir Is Nothing Then
            Return Nothing
        End If

        ' One file per instrument type, for example "A100DetectorView.xml".
        Dim file As String = Path.Combine(appDataDir, _instrumentType & DataFileSuffix)

        Return file
    End Function

#End Region

#Region "Shared variables"

    Private Shared _memory As UserDefinedRowSelections = Nothing 'Handles the case of a read only working directory.
#End Region

End Class
