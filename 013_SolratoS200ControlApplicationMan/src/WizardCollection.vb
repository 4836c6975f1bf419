' Loads wizard definitions from the system and IFC-options directories, where each file becomes
' one WizardDefinition keyed by its Id. The constructor then buckets definitions by group name
' into WizardGroup objects. It sorts the groups by their sort order and name, sorts the wizards
' inside each group, and flattens the result into the list used for enumeration. Lookups by Id and
' Count use the hashtable, while enumeration and Groups use the sorted lists.
Imports System.IO
Imports Solrato.S200.Control.InstrumentManagement

Public Class WizardCollection
	Implements IEnumerable

	Private _name As String
	''' <summary>
	''' Keyed by wizard Id and compared case-insensitively, so "Abc" and "ABC" are the same key; it
	''' also holds wizards with an empty GroupName, which never reach any group.
	''' </summary>
	Private _wizardHashtable As HashTable = New HashTable(CaseInsensitiveHashCodeProvider.DefaultInvariant, _
																													CaseInsensitiveComparer.DefaultInvariant)
	''' <summary>
	''' Enumeration order is the groups in sorted order, each followed by its sorted wizards, then
	''' anything appended by AddWizard.
	''' </summary>
	Private _wizardArray As New ArrayList
	Private _groupArray As New ArrayList

	ReadOnly Property Name() As String
		Get
			Return _name
		End Get
	End Property

	ReadOnly Property Count() As Integer
		Get
			Return _wizardHashtable.Count
		End Get
	End Property

	ReadOnly Property Groups() As ArrayList
		Get
			Return _groupArray
		End Get
	End Property

	Friend Sub New(name As String, fileWildCard As String)
		_name = name

		' The system directory is read first, so if an options file repeats an Id, its Add throws
		' and the system definition is kept.
		AddFilesToHashtable(InstrumentManager.Instance.PathToSystem, fileWildCard, _wizardHashtable)
		AddFilesToHashtable(InstrumentManager.Instance.PathToIFCOptions, fileWildCard, _wizardHashtable)

		Dim wiz As WizardDefinition
		Dim g As WizardGroup
		' Maps a group name to a single WizardGroup, ignoring case; the group takes the spelling
		' from the first wizard seen with that name.
		Dim groupHashTable = New HashTable(StringComparer.InvariantCultureIgnoreCase)
		Dim entry As DictionaryEntry
		Dim de As IDictionaryEnumerator = _wizardHashtable.GetEnumerator

		While de.MoveNext
			entry = CType(de.Current, DictionaryEntry)
			wiz = CType(entry.Value, WizardDefinition)

			If wiz.GroupName <> "" Then
				If groupHashTable.ContainsKey(wiz.GroupName) Then
					g = CType(groupHashTable(wiz.GroupName), WizardGroup)
				Else
					g = New WizardGroup(wiz.GroupName)
					groupHashTable.Add(g.Name, g)
					_groupArray.Add(g)
				End If

				g.Add(wiz)
			End If
		End While

		' The parameterless WizardGroup acts only as the comparer; sorting must follow every Add
		' because Add can still lower a group's sort order.
		_groupArray.Sort(New WizardGroup)

		For Each g In _groupArray
			g.Sort()
		Next

		' Filled only after both sorts, so enumeration follows group order first and then wizard
		' order.
		For Each g In _groupArray
			For Each wiz In g
				_wizardArray.Add(wiz)
			Next
		Next
	End Sub

	Function GetWizard(wizardId As String) As WizardDefinition
		Return CType(_wizardHashtable(wizardId), WizardDefinition)
	End Function

	Function ContainsWizard(wizardId As String) As Boolean
		Return _wizardHashtable.ContainsKey(wizardId)
	End Function

	Function GetGroupsAtServiceModeLevel(level As Integer) As ArrayList
		Dim result = New ArrayList

		For Each g As WizardGroup In _groupArray
			' A group is kept if at least one member qualifies, e.g. members needing levels 3 and
			' 5 qualify the group at level 3.
			If g.GetWizardsAtServiceModeLevel(level).Count > 0 Then
				result.Add(g)
			End If
		Next

		Return result
	End Function

	Private Sub AddFilesToHashtable(directory As String, fileWildCard As String, hashtable As HashTable)
		' A missing directory is swallowed and adds no wizards.
		Try
			Dim dirInfo As New DirectoryInfo(directory)

			Dim wiz As WizardDefinition

			For Each fileInfo As FileInfo In dirInfo.GetFiles(fileWildCard)
				Try
					' A file that fails to load or has a duplicate Id shows its exception and is
					' skipped; the remaining files still load.
					wiz = New WizardDefinition(fileInfo.FullName)
					hashtable.Add(wiz.Id, wiz)
				Catch ex As Exception
					ControlSoftware.ShowExceptionMessage(ex)
				End Try
			Next
		Catch ex As DirectoryNotFoundException
		End Try
	End Sub

	Friend Sub AddWizard(wizard As WizardDefinition)
		' The hashtable Add runs first, so a duplicate Id throws before the list changes; the
		' wizard joins no group and never appears in Groups.
		_wizardHashtable.Add(wizard.Id, wizard)
		_wizardArray.Add(wizard)
	End Sub

	Public Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return _wizardArray.GetEnumerator
	End Function

#Region "WizardGroup class "

	Public Class WizardGroup
		Implements IComparer
		Implements IEnumerable

		Private _groupName As String = ""
		''' <summary>
		''' A group whose members set no order keeps 10000 and sorts after every group with a lower
		''' order.
		''' </summary>
		Private _groupSortOrder As Integer = WizardDefinition._SORTORDER_DEFAULT
		Private _wizards As New ArrayList

		ReadOnly Property Name() As String
			Get
				Return _groupName
			End Get
		End Property

		Friend Sub New(groupName As String)
			_groupName = groupName
		End Sub

		''' <summary>
		''' Used only to create a comparer for sorting groups.
		''' </summary>
		Friend Sub New()
		End Sub

		Friend Sub Add(wizard As WizardDefinition)
			_wizards.Add(wizard)

			' _SORTORDER_DEFAULT (10000) means no sort order set. A group takes the lowest order set
			' by any member, e.g. members with 10000, 30 and 20 give 20.
			If wizard.GroupSortOrder <> WizardDefinition._SORTORDER_DEFAULT Then
				If _groupSortOrder = WizardDefinition._SORTORDER_DEFAULT Then
					_groupSortOrder = wizard.GroupSortOrder
				Else
					If wizard.GroupSortOrder < _groupSortOrder Then
						_groupSortOrder = wizard.GroupSortOrder
					End If
				End If
			End If
		End Sub

		Friend Function ContainsWizard(wizard As WizardDefinition) As Boolean
			Return _wizards.Contains(wizard)
		End Function

		Friend Sub RemoveWizard(wizard As WizardDefinition)
			_wizards.Remove(wizard)
		End Sub

		Friend Sub Sort()
			_wizards.Sort(New WizardDefinition)
		End Sub

		Default ReadOnly Property Item(index As Integer) As WizardDefinition
			Get
				Return CType(_wizards.Item(index), WizardDefinition)
			End Get
		End Property

		ReadOnly Property Count() As Integer
			Get
				Return _wizards.Count
			End Get
		End Property

		Function GetWizardsAtServiceModeLevel(level As Integer) As ArrayList
			Dim result = New ArrayList

			For Each wiz As WizardDefinition In _wizards
				' The level is an upper bound, so a wizard is included when its required level is
				' at or below it.
				If wiz.RequiredServiceModeLevel <= level Then
					result.Add(wiz)
				End If
			Next

			Return result
		End Function

		Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
			Dim result As Integer

			Dim gx As WizardGroup = CType(x, WizardGroup)
			Dim gy As WizardGroup = CType(y, WizardGroup)

			If gx._groupSortOrder = gy._groupSortOrder Then
				result = String.Compare(gx._groupName, gy._groupName, True)
			Else
				' For example, orders 20 and 30 give -10, which places the group with order 20
				' first; equal orders fall back to a case-insensitive name comparison.
				result = gx._groupSortOrder - gy._groupSortOrder
			End If

			Return result
		End Function

		Public Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			Return _wizards.GetEnumerator
		End Function
	End Class
#End Region
End Class
