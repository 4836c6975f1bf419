' Keeps an audit trail for a document: a list of saved file versions, each with a version number,
' date, user and change entries, plus one unsaved version that collects new changes. Callers
' record changes through AddAuditTrailEntry, which takes effect only while the trail is activated
' and no multi-update is pending. BeginMultiUpdate and EndMultiUpdate fold a run of changes into
' one entry. UpdateSettings moves the unsaved version into the saved list and starts a fresh one,
' after which SaveSettings writes the versions to XML and LoadSettings reads them back. Export
' builds a separate XML view of both pending and saved changes.
#Region "LIBRARIES"
Imports System.Collections.ArrayList
Imports Solrato.XmlManagement

#End Region

    ' <summary>Simple storage class for AskForAuditTrail Events</summary>
Public Class AskForAuditTrailEventArgs

#Region "Properties"

    ''' <summary>
    ''' Defaults to False, so it becomes True only if a handler sets Cancel.
    ''' </summary>
    Private _cancel As Boolean

#End Region

#Region "New"

    Public Sub New()

    End Sub

#End Region

#Region "CancelHandler"

    Public Property Cancel() As Boolean
        Get
            Return _cancel
        End Get
        Set(ByVal Value As Boolean)
            _cancel = Value
        End Set
    End Property

#End Region

End Class


''' <summary>
''' Owns the version history and the pending version. Clear replaces both objects rather than
''' emptying them, so references obtained earlier from FileVersionItems or UnsavedAuditTrail no
''' longer reflect the trail after it.
''' </summary>
Public Class AuditTrail

#Region "Properties"

    Private _fileVersions As ArrayList
    ''' <summary>
    ''' Version that collects changes not yet committed; LoadSettings and UpdateSettings keep its
    ''' Version one above the saved count.
    ''' </summary>
    Private _unsavedAuditTrail As AuditTrailFileVersionItem
    ''' <summary>
    ''' While True, AddAuditTrailEntry drops every change, so a batch leaves only the single entry
    ''' that EndMultiUpdate adds.
    ''' </summary>
    Private _multiUpdatePending As Boolean
    Private _activated As Boolean = False

#End Region

#Region "XML Tags"

    Private Const AUDIT_TRAIL_XML_SECTION As String = "AuditTrail"
    Private Const VERSIONS_XML_SECTION As String = "Versions"
    Private Const VERSION_XML_NODE As String = "Version"
    Private Const DATE_XML_NODE As String = "Date"
    Private Const USER_XML_NODE As String = "User"
    Private Const CHANGES_XML_SECTION As String = "Changes"
    Private Const ENTRY_XML_SECTION As String = "Entry"
    Private Const CHANGE_XML_NODE As String = "Change"
    Private Const COMMENT_XML_NODE As String = "Comment"

#End Region

#Region "New"

    Public Sub New()
        _fileVersions = New ArrayList
        _unsavedAuditTrail = New AuditTrailFileVersionItem
    End Sub

#End Region

#Region "Get Lists"

    Public ReadOnly Property UnsavedAuditTrail() As AuditTrailFileVersionItem
        Get

            Return _unsavedAuditTrail
        End Get
    End Property

    ''' <summary>
    ''' Returns the live list, not a copy; adding to or removing from it changes what SaveSettings
    ''' writes and what GetNextVersionNumber returns.
    ''' </summary>
    Public ReadOnly Property FileVersionItems() As ArrayList
        Get

            Return _fileVersions
        End Get
    End Property

#End Region

#Region "Trail Status"

    Public ReadOnly Property Activated() As Boolean
        Get

            Return _activated
        End Get
    End Property

    ''' <summary>
    ''' True as soon as any one condition holds; for example, a deactivated trail with two loaded
    ''' versions still exists.
    ''' </summary>
    Public ReadOnly Property Exists() As Boolean
        Get

            Return _activated Or _unsavedAuditTrail.AuditTrailEntrys.Count > 0 Or _fileVersions.Count > 0
        End Get
    End Property

    Friend Sub BeginMultiUpdate()
        _multiUpdatePending = True
    End Sub

    ''' <summary>
    ''' The flag is cleared before adding, otherwise the pending check would drop the summary entry;
    ''' it is still dropped if the trail is not activated.
    ''' </summary>
    Friend Sub EndMultiUpdate(ByVal changeDescription As String)
        _multiUpdatePending = False
        AddAuditTrailEntry(changeDescription, "")
    End Sub

    Friend Sub ActivateAuditTrail()
        _activated = True
    End Sub

    Friend Sub DeactivateAuditTrail()
        _activated = False
    End Sub

#End Region

#Region "AddAuditTrailEntry"

    ''' <summary>
    ''' Resets to the state of a new instance, including deactivation, so entries are ignored until
    ''' ActivateAuditTrail is called again.
    ''' </summary>
    Friend Sub Clear()
        _activated = False
        _fileVersions = New ArrayList
        _multiUpdatePending = False
        _unsavedAuditTrail = New AuditTrailFileVersionItem
    End Sub

    ''' <summary>
    ''' Both guards return silently, so callers get no signal when a change is not recorded.
    ''' </summary>
    Friend Sub AddAuditTrailEntry(ByVal change As String, ByVal comment As String)

        If _multiUpdatePending Then
            Return
        End If

        If Not _activated Then
            Return
        End If

        _unsavedAuditTrail.AddAuditTrailEntry(change, comment)
    End Sub

#End Region

#Region "Export"

    ' <summary>
    ' export a reference to this running audittrail
    ' </summary>
    Friend Function Export() As XmlSection
        ' The layout differs from SaveSettings: changes are Change elements with a Text attribute
        ' and dates use the current culture, so LoadSettings cannot read this output back.
        Dim exportSection As New XmlSection("<AuditTrail></AuditTrail>")

        'Add unsaved changes
        Dim currentSection As New XmlSection("<UnsavedChanges></UnsavedChanges>")

        For Each change As AuditTrailChangeItem In _unsavedAuditTrail.AuditTrailEntrys
            Dim entry As New XmlSection("<Change></Change>")
            entry.AddAttribute("Text", change.ChangeDescription)
            entry.AddChildNode(COMMENT_XML_NODE, change.Comment, XmlSectionValueNodeType.String)
            currentSection.AddChildSection(entry)
        Next
        exportSection.AddChildSection(currentSection)

        Dim historyChanges As New XmlSection("<SavedChanges></SavedChanges>")

        ' Saved versions go under SavedChanges/FileVersions as File elements carrying Version,
        ' Date and User attributes, each followed by its Change elements.
        Dim listOfFiles As New XmlSection("<FileVersions></FileVersions>")
        For Each file As AuditTrailFileVersionItem In _fileVersions

            Dim fileSection As New XmlSection("<File></File>")
            fileSection.AddAttribute(VERSION_XML_NODE, file.Version.ToString())
            fileSection.AddAttribute(DATE_XML_NODE, file.ChangeDate.ToString())
            fileSection.AddAttribute(USER_XML_NODE, file.User)

            For Each fileChange As AuditTrailChangeItem In file.AuditTrailEntrys
                Dim entry As New XmlSection("<Change></Change>")
                entry.AddAttribute("Text", fileChange.ChangeDescription)
                entry.AddChildNode(COMMENT_XML_NODE, fileChange.Comment, XmlSectionValueNodeType.String)
                fileSection.AddChildSection(entry)
            Next

            listOfFiles.AddChildSection(fileSection)
        Next

        historyChanges.AddChildSection(listOfFiles)
        exportSection.AddChildSection(historyChanges)

        Return exportSection
    End Function


#End Region

#Region "LoadSettings"

    ''' <summary>
    ''' Reads each Versions child in document order and appends it. Existing versions are kept, so
    ''' loading twice without Clear duplicates the history.
    ''' </summary>
    Friend Sub LoadSettings(ByVal section As XmlSection)
        With section

            Dim nodeChange As String
            Dim nodeComment As String

            For Each file As Xml.XmlNode In .GetChildNodes(VERSIONS_XML_SECTION)

                Dim auditTrailItem As AuditTrailFileVersionItem = New AuditTrailFileVersionItem
                Dim changeItem As AuditTrailChangeItem
                Dim nodeListOfChanges As New ArrayList
                Dim nodeNewFileVersion As XmlSection
                Dim nodeEntry As XmlSection
                Dim nodeChanges As XmlSection
                Dim nodeValue As XmlSection

                nodeNewFileVersion = New XmlSection(file)
                nodeValue = New XmlSection(nodeNewFileVersion.GetNode(VERSION_XML_NODE))
                ' The stored number is taken as is; it is not checked against the item's position
                ' in the list.
                auditTrailItem.SetVersion(nodeValue.GetInteger)
                nodeValue = New XmlSection(nodeNewFileVersion.GetNode(DATE_XML_NODE))
                ' The Date text must be in invariant format, as SaveSettings writes it;
                ' DateTime.Parse throws if it cannot parse the value.
                auditTrailItem.SetChangeDate(DateTime.Parse(nodeValue.GetString, System.Globalization.DateTimeFormatInfo.InvariantInfo))
                nodeValue = New XmlSection(nodeNewFileVersion.GetNode(USER_XML_NODE))
                auditTrailItem.SetUserName(nodeValue.GetString)

                nodeChanges = New XmlSection(nodeNewFileVersion.GetNode(CHANGES_XML_SECTION))
                For Each change As Xml.XmlNode In nodeChanges.GetChildNodes(ENTRY_XML_SECTION)

                    nodeEntry = New XmlSection(change)
                    nodeChange = nodeEntry.GetString(CHANGE_XML_NODE)
                    nodeComment = nodeEntry.GetString(COMMENT_XML_NODE)

                    changeItem = New AuditTrailChangeItem(nodeChange, nodeComment)
                    nodeListOfChanges.Add(changeItem)
                Next
                ' A fresh list is built for each version, so no two loaded items share a change
                ' list.
                auditTrailItem.SetAuditTrailEntrys(nodeListOfChanges)
                _fileVersions.Add(auditTrailItem)
            Next

        End With
        ' After three loaded versions the pending version becomes 4, matching the number
        ' UpdateSettings will assign.
        _unsavedAuditTrail.SetVersion(GetNextVersionNumber())
    End Sub

    ''' <summary>
    ''' Assumes versions are numbered 1 to n in list order; with three saved versions it returns 4.
    ''' </summary>
    Friend Function GetNextVersionNumber() As Integer

        Return _fileVersions.Count + 1
    End Function

#End Region

#Region "SaveSettings"

    Friend Function SaveSettings() As XmlSection
        Dim saveXmlSection As New XmlSection("<AuditTrail></AuditTrail>")

        Dim fileVersions As ArrayList
        ' With no saved history, the pending version is written in its place, so the output always
        ' has at least one Versions section. Once history exists, pending entries are written only
        ' after UpdateSettings has moved them into the list.
        If _fileVersions.Count = 0 Then
            fileVersions = New ArrayList
            fileVersions.Add(_unsavedAuditTrail)
        Else
            fileVersions = _fileVersions
        End If

        Dim currentXmlSection As XmlSection
        Dim changeList As XmlSection
        Dim changeEntry As XmlSection

        For Each file As AuditTrailFileVersionItem In fileVersions

            'Change
            currentXmlSection = New XmlSection("<Versions></Versions>")
            ' Version is written as a string node; LoadSettings reads it back with GetInteger.
            Dim node As Xml.XmlNode = currentXmlSection.AddChildNode(VERSION_XML_NODE, file.Version, XmlSectionValueNodeType.String)
            ' Invariant culture keeps the date parseable by LoadSettings whatever the machine's
            ' regional settings are.
            node = currentXmlSection.AddChildNode(DATE_XML_NODE, file.ChangeDate.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo), XmlSectionValueNodeType.String)
            node = currentXmlSection.AddChildNode(USER_XML_NODE, file.User, XmlSectionValueNodeType.String)

            changeList = New XmlSection("<Changes></Changes>")
            For Each Change As AuditTrailChangeItem In file.AuditTrailEntrys
                changeEntry = New XmlSection("<Entry></Entry>")
                changeEntry.AddChildNode(CHANGE_XML_NODE, Change.ChangeDescription, XmlSectionValueNodeType.String)
                changeEntry.AddChildNode(COMMENT_XML_NODE, Change.Comment, XmlSectionValueNodeType.String)
                changeList.AddChildSection(changeEntry)
            Next

            currentXmlSection.AddChildSection(changeList)
            saveXmlSection.AddChildSection(currentXmlSection)
        Next

        Return saveXmlSection
    End Function

#End Region

#Region "Methode Update Settings"

    ''' <summary>
    ''' Commits the pending version. With three saved versions it is numbered 4, stamped with the
    ''' current time and appended, and then a new pending version numbered 5 is started. The user
    ''' name stays the one captured when the pending item was constructed.
    ''' </summary>
    Friend Sub UpdateSettings()

        _unsavedAuditTrail.SetVersion(_fileVersions.Count + 1)
        _unsavedAuditTrail.SetChangeDate(DateTime.Now)
        _fileVersions.Add(_unsavedAuditTrail)
        _unsavedAuditTrail = New AuditTrailFileVersionItem
        _unsavedAuditTrail.SetVersion(GetNextVersionNumber())
    End Sub

#End Region

End Class

''' <summary>
''' One recorded change: a description plus a comment, both stored exactly as given.
''' </summary>
Public Class AuditTrailChangeItem

#Region "Properties"

    Private _change As String
    Private _comment As String

#End Region

#Region "New"

    Public Sub New(ByVal change As String, ByVal comment As String)
        _change = change
        _comment = comment
    End Sub

#End Region

#Region "Comment"

    Public Property Comment() As String
        Get

            Return _comment
        End Get

        Set(ByVal Value As String)
            _comment = Value
        End Set
    End Property

#End Region

#Region "Change Description"

    Public ReadOnly Property ChangeDescription() As String
        Get
            Return _change
        End Get

    End Property

    Public Sub SetChangeDescription(ByVal Value As String)

        _change = Value

    End Sub

#End Region

End Class

Public Class AuditTrailFileVersionItem

#Region "Properties"

    Private _version As Integer
    Private _date As DateTime
    Private _user As String
    Private _auditTrailChanges As ArrayList

#End Region

#Region "New"

    ''' <summary>
    ''' Defaults are version 1, the current OS user name and the creation time. LoadSettings and
    ''' UpdateSettings overwrite the version and date later.
    ''' </summary>
    Public Sub New()
        _version = 1
        _user = System.Environment.UserName
        _date = DateTime.Now
        _auditTrailChanges = New ArrayList
    End Sub

#End Region

#Region "Get Version"

    Public ReadOnly Property Version() As Integer
        Get

            Return _version
        End Get
    End Property

    Friend Sub SetVersion(ByVal value As Integer)
        _version = value
    End Sub

#End Region

#Region "Get ChangeDate"

    Public ReadOnly Property ChangeDate() As DateTime
        Get

            Return _date
        End Get
    End Property

    Friend Sub SetChangeDate(ByVal value As DateTime)
        _date = value
    End Sub

#End Region

#Region "Get User"

    Public ReadOnly Property User() As String
        Get

            Return _user
        End Get
    End Property

    Friend Sub SetUserName(ByVal Value As String)

        _user = Value

    End Sub

#End Region

#Region "Get AuditTrailChangeLists"

    Public ReadOnly Property AuditTrailEntrys() As ArrayList
        Get

            Return _auditTrailChanges
        End Get
    End Property

    ''' <summary>
    ''' Stores the given list itself, so later changes to that list show up here; passing Nothing
    ''' makes AddAuditTrailEntry ignore entries.
    ''' </summary>
    Public Sub SetAuditTrailEntrys(ByVal Value As ArrayList)

        _auditTrailChanges = Value

    End Sub

#End Region

#Region "AddAuditTrailEntry"

    Friend Sub AddAuditTrailEntry(ByVal change As String, ByVal comment As String)

        Dim entry As AuditTrailChangeItem = New AuditTrailChangeItem(change, comment)
        ' A Nothing list, reachable only through SetAuditTrailEntrys, turns the add into a silent
        ' no-op.
        If _auditTrailChanges Is Nothing Then Return

        _auditTrailChanges.Add(entry)
    End Sub

    Friend Sub Clear()

        _auditTrailChanges.Clear()
    End Sub

#End Region

End Class
