Imports Solrato.Data.ControlDataManagement
Imports Solrato.Data.DataManagementBase

''' <summary>
''' This class is used to hold a list of keyword items in a way that conveniently 
''' supports the concept of grouping. Grouping occurs on all fields, but all fields 
''' except the FLOWCELLS field can be treated as 'global' or flowcell specific.
''' The way a single flowcell is comprised of a reference and a ligand flowcell, if
''' each item has a usagecount that equals the number of curves, then the item is 
''' global and applies to all curves. If the usage count is less that number of curves,
''' then it is flowcell specific. In the current implementation, if a global keyword 
''' (i.e with usage count equal to number of curves) has the same value in different 
''' levels of the hierarchy, then it is displayed in the more specific level of the 
''' hierarchy. The mapping to the data likely is not as hierarchical, but merely 
''' represents a means of applying to all curves.
''' </summary>
Public Class KeywordGrouper : Implements IEnumerable

	Dim _keywords As ArrayList
	Private _hasFlowcellSpecificKeywords As Boolean

	''' <summary>
	''' Returns true if there are flowcell specific keywords each only applying to some curves. 
	''' </summary>
	ReadOnly Property ContainsFlowcellSpecificKeywords() As Boolean
		Get
			' Set when any key/value pair was found on fewer curves than numberOfCurves.
			Return _hasFlowcellSpecificKeywords
		End Get
	End Property

	''' <summary>
	''' This is the only means of constructing this object. A list of keywords and the number of curves.
	''' </summary>
	Sub New(ByVal keywords As ArrayList, ByVal numberOfCurves As Integer)
		'The first step is to populate an arraylist of grouper items 
		'Sort that by usage and flowcell
		'Then clone the elements with usagecount = number of curves into a new list called
		'_keywords
		'Those items should have their flowcell property set to all
		'The elements of the original list that have a low usage count are join with a flowcell
		'suffix resulting in a combined key and appended to _keywords

		Dim hashedKeywords As New Hashtable
		Dim groupedKeywords As New ArrayList
		'This list holds the groupings for all keywords with the same key and value
		For Each Keyword As KeywordItem In keywords
			Dim groupedkeyword As New KeywordGrouperItem(Keyword)
			groupedKeywords.Add(groupedkeyword)
			' Hashtable keys compare case-sensitively, so keys or values that differ only in
			' case form separate groups, even though the sort ignores case.
			If hashedKeywords.ContainsKey(groupedkeyword.HashKey) = True Then
				DirectCast(hashedKeywords(groupedkeyword.HashKey), KeywordGrouperItem).IncrementUsageCount()
			Else
				hashedKeywords.Add(groupedkeyword.HashKey, groupedkeyword)
			End If
		Next

		'Now create entries for any groups that are below the usage limit. In other words, remove flowcell 
		'specific keywords that have the same key and value and since we are going to create the flowcell 
		'designator ourselves by clearing the flowcell of the matched element. Another element is inserted into the 
		'result list below.
           _hasFlowcellSpecificKeywords = False
		Dim flowcellSpecificKeywords As New ArrayList
		For Each keyword As KeywordGrouperItem In groupedKeywords
			' Only the first item of each key/value group holds the count, so every member of
			' a group is judged by the same total. With 3 curves, "Temp"/"25" seen on all 3
			' becomes one global row, while "Conc"/"10" seen on 2 gives two rows, each keeping
			' its own flowcell. If numberOfCurves is zero or less, nothing is flowcell
			' specific.
			If (DirectCast(hashedKeywords(keyword.HashKey), KeywordGrouperItem).UsageCount) < numberOfCurves Then
				'This is a flowcell specific keyword
                   _hasFlowcellSpecificKeywords = True
                   flowcellSpecificKeywords.Add(keyword)
			End If
		Next

		For Each keyword As KeywordGrouperItem In flowcellSpecificKeywords
			' Members of a group share one HashKey, so only the first of them finds it still
			' present.
			If hashedKeywords.ContainsKey(keyword.HashKey) Then
				'Remove the keyword from the working list since we have captured all 
				'the possible flowcells 
				hashedKeywords.Remove(keyword.HashKey)
			End If
		Next

		Dim allFlowcellsDesignator As String
		' Taken from the string table, so the designator follows the resource text rather than
		' a fixed literal.
		allFlowcellsDesignator = StringTable.GetString(StringTable.StringResourceId.KeywordTableAllFlowcellsValue)
		'Now all the keywords either have been removed from the list because they are flowcell specific 
		'and we have collected all the possible values for them already. The remainder of hashedkeywords
		'applies to all flowcells. 
		For Each groupedItem As KeywordGrouperItem In hashedKeywords.Values
               ' Only the flowcell text changes here; marking the item as applying to all curves
               ' places it before the flowcell-specific rows of the same key.
               groupedItem.FlowCell = allFlowcellsDesignator
               groupedItem.AppliesToAllCurves = True
               flowcellSpecificKeywords.Add(groupedItem)
           Next

           ' ArrayList.Sort is not stable, and CompareTo never looks at Value, so rows equal on
           ' key, flag and flowcell may come out in any order.
           flowcellSpecificKeywords.Sort()
           _keywords = flowcellSpecificKeywords
       End Sub

	Public Class KeywordGrouperItem : Implements IComparable


		Friend ReadOnly Key As String
		Friend ReadOnly Value As String
		Private _flowcell As String
		Private _referenceSubtracted As Boolean
		Friend ReadOnly KeywordItem As KeywordItem
		Private _usageCount As Integer
           Private _appliesToAllCurves As Boolean
           Friend ReadOnly HashKey As String

		Overloads Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
			Dim other As KeywordGrouperItem
			' Throws InvalidCastException for anything but a KeywordGrouperItem; only such
			' items are added to the list.
			other = DirectCast(obj, KeywordGrouperItem)

			Dim c As Integer = String.Compare(Key, other.Key, True)
               If c = 0 Then
                   ' Within one key, rows that apply to all curves come first; after them, entries
                   ' that are not reference-subtracted come before subtracted ones, whatever the
                   ' flowcell text.
                   If _appliesToAllCurves <> other._appliesToAllCurves Then
                       If _appliesToAllCurves Then
                           Return -1
                       Else
                           Return 1
                       End If
                   End If
                   If _referenceSubtracted <> other._referenceSubtracted Then
                       If _referenceSubtracted Then
                           Return 1
                       Else
                           Return -1
                       End If
                   End If
                   c = String.Compare(_flowcell, other._flowcell, True)
               End If
               Return c
           End Function

           ''' <summary>
           ''' Preserves information from the keyword and creates a hashkey from the key and value
           ''' Also starts the usagecount off at 1.
           ''' </summary>
           Public Sub New(ByVal Keyword As KeywordItem)
			Me.KeywordItem = Keyword
			Me.Key = Keyword.Key
			Me.Value = Keyword.Value
               Me._flowcell = Keyword.Curve.FlowCell
               ' A hyphen after the first character marks a subtracted pair: "2-1" is true, "2"
               ' is false, and a leading hyphen alone does not count.
               Me._referenceSubtracted = (_flowcell.IndexOf("-"c) > 0)
               ' The carriage-return separator keeps "ab"+"c" and "a"+"bc" apart, unless a key
               ' itself contains one.
               HashKey = Me.Key & Chr(13) & Me.Value
			Me._usageCount = 1
		End Sub

		''' <summary>
		''' This method is used to update the usage count while grouping. 
		''' </summary>
		Public Sub IncrementUsageCount()
			_usageCount += 1
		End Sub

		Public Property FlowCell As String
			Set(ByVal Value As String)
				_flowcell = Value
			End Set
			Get
				Return _flowcell
			End Get
		End Property

           Public Property AppliesToAllCurves As Boolean
               Set(ByVal Value As Boolean)
                   _appliesToAllCurves = Value
               End Set
               Get
                   Return _appliesToAllCurves

               End Get
           End Property
           Public ReadOnly Property UsageCount() As Integer
               Get
                   Return _usageCount
               End Get
           End Property
       End Class

       ''' <summary>
       ''' Enumerator that returns KeywordGrouperItems in sorted order. 
       ''' Sort on flowcell value to always present value for complete flowcells
       ''' prior to values for specific reference and ligand flowcells. That way
       ''' when repeated keywords are removed, the complete flowcell values have already bee
       ''' encoutered. This description does not match pre 1.0 software but make more sense.
       ''' 
       ''' It may not make sense because if omet keywords have a specific flowcell value, 
       ''' why not always display the specific value rather than promoted it to the complete flowcell. 
       ''' In particular why would anyone think they can elect to remove the flowcell specific keywords
       ''' if the all the flocells are shaded. 
       ''' The removal of a keyword listed against a complete flowcell has no effect 
       ''' on the data. Though showing the label would be more convinient than visually verifying that
       ''' the all flowcell value in the table only occurs for common keywords.  
       ''' </summary>
       Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
           Return _keywords.GetEnumerator()
       End Function
   End Class
