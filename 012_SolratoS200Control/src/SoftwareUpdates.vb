' Gathers the installed edition and the list of installed updates from two INI files in the
' application's SYSTEM folder. This happens once, in the shared constructor, and the results are
' exposed through shared read-only properties. The merged list can be written into a result file's
' environment variables and read back as plain descriptions, and the edition can be appended to a
' version string.
Imports Solrato.Data.DataManagementBase

''' <summary>
''' Keeps track of updates installed on the instrument.
''' </summary>
Public Class SoftwareUpdates
  Private Const _VERSION_LOG_FILE As String = "\SYSTEM\Version.log"
  Private Const _UPDATES_LOG_FILE As String = "\SYSTEM\Updates.log"

  Private Const _VERSION_SECTION As String = "Version"
  Private Const _EDITION_KEY As String = "Edition"

  Private Const _UPDATES_SECTION As String = "Updates"

  Private Shared _edition As String = ""
  ''' <summary>
  ''' Stays Nothing when no update was found, which Count and IsAvailable treat as none.
  ''' </summary>
  Private Shared _updates As UpdateItem()

  Public Class UpdateItem
    Private _id As String
    Private _description As String

    Public ReadOnly Property Id() As String
      Get
        Return _id
      End Get
    End Property

    Public ReadOnly Property Description() As String
      Get
        Return _description
      End Get
    End Property

    ''' <summary>
    ''' The definition must contain "=". Splitting into at most two parts keeps any further "=" in
    ''' the description, so "U1=fix a=b" gives id "U1" and description "fix a=b".
    ''' </summary>
    Public Sub New(ByVal updateDefinition As String)
      Dim args As String() = updateDefinition.Split("=".ToCharArray(), 2)
      _id = args(0)
      _description = args(1)
    End Sub

    Public Sub New(ByVal updateId As String, ByVal updateDescription As String)
      _id = updateId
      _description = updateDescription
    End Sub

  End Class

  Public Shared ReadOnly Property Edition() As String
    Get
      Return _edition
    End Get
  End Property

  Public Shared ReadOnly Property Updates() As UpdateItem()
    Get
      Return _updates
    End Get
  End Property

  Public Shared ReadOnly Property Count() As Integer
    Get
      If _updates Is Nothing Then
        Return 0
      Else
        Return _updates.Length
      End If
    End Get
  End Property

  Public Shared ReadOnly Property IsAvailable() As Boolean
    Get
      Return _updates IsNot Nothing AndAlso _updates.Length > 0
    End Get
  End Property

  ''' <summary>
  ''' Version.log's edition wins, and Updates.log's value serves only as its default. Lines from
  ''' both files are pooled and sorted case-insensitively. A repeated id gets "#" and a counter, so
  ''' "A=x" and "a=y" become ids "A" and "a#1". Errors are shown in a message box instead of
  ''' propagating.
  ''' </summary>
  Shared Sub New()
    Try
      Dim versionLogFile As New IO.IniFile(Application.StartupPath & _VERSION_LOG_FILE, False)
      Dim updatesLogFile As New IO.IniFile(Application.StartupPath & _UPDATES_LOG_FILE, False)

      _edition = updatesLogFile.GetString(_VERSION_SECTION, _EDITION_KEY, "")
      _edition = versionLogFile.GetString(_VERSION_SECTION, _EDITION_KEY, _edition)

      Dim allUpdateDefinitions As New ArrayList()
      LoadUpdates(allUpdateDefinitions, versionLogFile)
      LoadUpdates(allUpdateDefinitions, updatesLogFile)

      allUpdateDefinitions.Sort(System.Collections.CaseInsensitiveComparer.DefaultInvariant)
      Dim updates As New ArrayList()
      Dim updateNameRegistration As New Hashtable(StringComparer.InvariantCultureIgnoreCase)
      For Each updateDefinition As String In allUpdateDefinitions
        Dim args As String() = updateDefinition.Split("=".ToCharArray(), 2)
        Dim updateId As String
        Dim suffix As Integer = 0
        updateId = args(0)
        While updateNameRegistration.ContainsKey(updateId)
          suffix += 1
          updateId = args(0) & "#" & suffix.ToString()
        End While
        updateNameRegistration.Add(updateId, Nothing)
        updates.Add(New UpdateItem(updateId, args(1)))
      Next
      If updates.Count > 0 Then
        ReDim _updates(updates.Count - 1)
        updates.CopyTo(_updates)
      End If

    Catch ex As Exception
      MsgBox(ex.ToString())
    End Try
  End Sub

  ''' <summary>
  ''' Appends the edition directly when the version ends in a digit or a space, and with a colon
  ''' otherwise. With edition "SE", "2.1" becomes "2.1SE" and "2.1b" becomes "2.1b:SE". Expects a
  ''' non-empty baseNumber.
  ''' </summary>
  Public Shared Function MergeVersionNumberAndEdition(ByVal baseNumber As String) As String
    If _edition = "" Then Return baseNumber
    Dim v As String = baseNumber.Substring(baseNumber.Length - 1)
    If (Asc(v) >= Asc("0") AndAlso Asc(v) <= Asc("9")) OrElse v = " " Then
      Return baseNumber & _edition
    Else
      Return baseNumber & ":" & _edition
    End If
  End Function

  ''' <summary>
  ''' Stores only descriptions, not ids. The count goes under UpdatesCount, and each description
  ''' goes under the UpdateDescription key's text plus its 1-based position, so three updates use
  ''' suffixes 1 to 3.
  ''' </summary>
  Public Shared Sub SaveUpdatesInformationInResultFile(ByVal resultFile As Data.ControlDataManagement.DataManager)
    If _updates IsNot Nothing AndAlso _updates.Length > 0 Then
      Dim dataModifier As Data.ControlDataManagement.DataModifier = resultFile.GetDataModifier()
      dataModifier.SetEnvironmentVariable(EnvironmentVariableKeys.UpdatesCount, _updates.Length.ToString())
      Dim counter As Integer = 1
      For Each upd As UpdateItem In _updates
        dataModifier.SetEnvironmentVariable(EnvironmentVariableKeys.UpdateDescription.ToString() & counter.ToString(), _
            upd.Description)
        counter += 1
      Next
    End If
  End Sub

  ''' <summary>
  ''' Reverses the save. Returns Nothing when the count is absent or not positive, and otherwise
  ''' returns the descriptions in their saved order.
  ''' </summary>
  Public Shared Function LoadUpdatesInformationFromResultFile(ByVal resultFile As Data.ControlDataManagement.DataManager) As String()
    Dim updatesCount As Integer = 0
    If Not resultFile.EnvironmentVariables.ContainsKey(EnvironmentVariableKeys.UpdatesCount) Then
      Return Nothing
    End If
    updatesCount = CInt(resultFile.EnvironmentVariables(EnvironmentVariableKeys.UpdatesCount).Value)
    If updatesCount <= 0 Then
      Return Nothing
    End If
    Dim descriptions(updatesCount - 1) As String
    For i As Integer = 1 To updatesCount
      descriptions(i - 1) = resultFile.EnvironmentVariables(EnvironmentVariableKeys.UpdateDescription.ToString() & i.ToString()).Value
    Next
    Return descriptions
  End Function

  ''' <summary>
  ''' Splits the section on line feeds and skips lines lacking "=" or having a blank description.
  ''' Kept lines are trimmed, which also drops a trailing carriage return.
  ''' </summary>
  Private Shared Sub LoadUpdates(ByVal array As ArrayList, ByVal iniFile As IO.IniFile)
    Dim updatesSection As String = iniFile.GetSection(_UPDATES_SECTION)
    If updatesSection IsNot Nothing Then
      Dim updateDefinitions As String() = updatesSection.Split(Chr(10))
      For Each updateDefinition As String In updateDefinitions
        Dim args As String() = updateDefinition.Split("=".ToCharArray(), 2)
        If args.Length = 2 AndAlso args(1).Trim().Length > 0 Then
          array.Add(updateDefinition.Trim())
        End If
      Next
    End If
  End Sub

End Class
