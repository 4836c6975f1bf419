' Models a named position variable of a method: the content and volume to place, its region,
' pool/full/exact/mix flags, an optional default position and a mapping to a concrete method
' position. Variables can be built from section variables, which are checked for mix-volume and
' flag conflicts. Further uses of the same variable are merged in with AddToPosition. For sorting,
' PrepareForSort first resolves two sort keys into properties on each variable, and the nested
' comparer compares these, falling back to the default sort index. MDLMethodPositionVariableList
' stores variables under their name or under name plus scope.
Imports Solrato.S200.Control.InstrumentManagement
Imports System.Text
Imports Solrato.Math
Imports System.Globalization

Namespace Mdl
Public Class MDLMethodPositionVariable
    Private Shared _log As log4net.ILog = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' PrepareForSort treats this sort key as the variable's content rather than a property name,
    ''' and matches it case-sensitively.
    ''' </summary>
    Public Const SORTBY_CONTENT As String = "Content"

    Private _name As String
    Private _saveKey As String
    Private _usedInSubMethod As String
    Private _regionName As String
    Private _content As String
    Private _volume As Integer
    Private _pool As Boolean
    Private _locked As Boolean
    Private _full As Boolean
    Private _exact As Boolean
    Private _mixPosition As Boolean
    Private _mixVolume As Integer
    ''' <summary>
    ''' Takes effect only while a default position is set; see FixedPosition.
    ''' </summary>
    Private _fixedPosition As Boolean = False
    Private _defaultSortIndex As Integer = 0
    Private _defaultPosition As String = ""
    ''' <summary>The saved position as FullName (Rack/Tray/Vial) of the tray position</summary>
    Private _savedPosition As String = ""
    Private _mappedToMethodPosition As MDLMethodPosition
    Private _properties As New MDLMethodPositionPropertyList
    ''' <summary>
    ''' Holds the two sort properties that PrepareForSort fills and the comparer reads. An entry is
    ''' Nothing when its key is empty or not found.
    ''' </summary>
    Private _sortByProperties(1) As MDLMethodPositionProperty
    Private _indexedPosition As Boolean

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property SaveKey() As String
        Get
            Return _saveKey
        End Get
    End Property

    Public ReadOnly Property UsedInSubMethod() As String
        Get
            Return _usedInSubMethod
        End Get
    End Property

    Public Property RegionName() As String
        Get
            Return _regionName
        End Get
        Set(ByVal Value As String)
            _regionName = Value
        End Set
    End Property
    Public ReadOnly Property Content() As String
        Get
            Return _content
        End Get
    End Property

    Public ReadOnly Property Position() As String
        Get
            ' Yields the mapped vial's full name when mapped to a method position that has a vial.
            ' Otherwise, for a variable named Sample1, it gives the marker
            ' "#$(Sample1)-not_mapped#" when mapped without a vial, and "#$(Sample1)#" when not
            ' mapped at all.
            If _mappedToMethodPosition IsNot Nothing Then
                If _mappedToMethodPosition.Vial Is Nothing Then
                    Return "#$(" & _name & ")-not_mapped#"
                Else
                    Return _mappedToMethodPosition.Vial.FullName
                End If
            Else
                Return "#$(" & _name & ")#"
            End If
        End Get
    End Property

    Public Property SavedPosition() As String
        Get
            Return _savedPosition
        End Get
        Set(ByVal Value As String)
            _savedPosition = Value
        End Set
    End Property

    Public Property MappedToMethodPosition() As MDLMethodPosition
        Get
            Return _mappedToMethodPosition
        End Get
        Set(ByVal Value As MDLMethodPosition)
            _mappedToMethodPosition = Value
        End Set
    End Property

    Public ReadOnly Property Volume() As Integer
        Get
            Return _volume
        End Get
    End Property

    Public ReadOnly Property MixPosition() As Boolean
        Get
            Return _mixPosition
        End Get
    End Property

    Public ReadOnly Property MixVolume() As Integer
        Get
            Return _mixVolume
        End Get
    End Property

    Public Property Pool() As Boolean
        Get
            Return _pool
        End Get
        Set(ByVal Value As Boolean)
            _pool = Value
        End Set
    End Property

    Public ReadOnly Property Full() As Boolean
        Get
            Return _full
        End Get
    End Property

    Public ReadOnly Property Exact() As Boolean
        Get
            Return _exact
        End Get
    End Property

    Public Property Locked() As Boolean
        Get
            Return _locked
        End Get
        Set(ByVal Value As Boolean)
            _locked = Value
        End Set
    End Property

    Public Property FixedPosition() As Boolean
        Get
            ' A variable counts as fixed only if the fixed flag is set and the default position is
            ' non-empty.
            Return IsDefaultPositionAvailable() AndAlso _fixedPosition
        End Get
        Set(ByVal Value As Boolean)
            _fixedPosition = Value
        End Set
    End Property

    Public Property DefaultPosition() As String
        Get
            Return _defaultPosition
        End Get
        Set(ByVal Value As String)
            ' A leading "F:" or "f:" marks the position fixed and is stripped, so "F:R1/T2/V3"
            ' stores "R1/T2/V3" with fixed True. Any other value is stored as given and clears the
            ' fixed flag.
            If Value.StartsWith("F:") OrElse Value.StartsWith("f:") Then
                _defaultPosition = Value.Substring(2)
                _fixedPosition = True
            Else
                _defaultPosition = Value
                _fixedPosition = False
            End If
        End Set
    End Property

    Public Property Properties() As MDLMethodPositionPropertyList
        Get
            Return _properties
        End Get
        Set(ByVal Value As MDLMethodPositionPropertyList)
            _properties = Value
        End Set
    End Property

    ''' <summary>
    ''' Constructor for pool/full variables; the mix flag is False and mix volume stays 0.
    ''' </summary>
    Friend Sub New(ByVal name As String, ByVal saveKey As String, ByVal usedInSubMethod As String, ByVal regionName As String, ByVal content As String, ByVal volume As Integer, ByVal pool As Boolean, ByVal full As Boolean, ByVal locked As Boolean, ByVal defaultPosition As String, Optional ByVal exact As Boolean = False)
        _name = name
        _saveKey = saveKey
        _usedInSubMethod = usedInSubMethod
        _regionName = regionName
        _content = content
        _volume = volume
        ' Assigned through the property so that an "F:" prefix sets the fixed flag.
        Me.DefaultPosition = defaultPosition
        _pool = pool
        _full = full
        _locked = locked
        _mixPosition = False
        _exact = exact
    End Sub

    ''' <summary>
    ''' Constructor for mix variables; pool and full are forced False, matching the rule that mix
    ''' cannot be combined with them.
    ''' </summary>
    Friend Sub New(ByVal name As String, ByVal saveKey As String, ByVal usedInSubMethod As String, ByVal regionName As String, ByVal content As String, ByVal mixVolume As Integer, ByVal volume As Integer, ByVal mixPosition As Boolean, ByVal locked As Boolean, ByVal defaultPosition As String, Optional ByVal exact As Boolean = False)
        _name = name
        _saveKey = saveKey
        _usedInSubMethod = usedInSubMethod
        _regionName = regionName
        _content = content
        _mixPosition = mixPosition
        _mixVolume = mixVolume
        _volume = volume
        Me.DefaultPosition = defaultPosition
        _pool = False
        _full = False
        _locked = locked
        _exact = exact
    End Sub

    ''' <summary>
    ''' Builds the variable from a section variable with no save key, taking UsedVolume as its
    ''' volume, then validates the mix settings.
    ''' </summary>
    Friend Sub New(ByVal usedInSubMethod As String, ByVal mdlSectionPosition As MDLSectionPositionVariable)
        With mdlSectionPosition
            _name = .Name
            _saveKey = Nothing
            _usedInSubMethod = usedInSubMethod
            _regionName = .RegionName
            _content = .Content
            _volume = .UsedVolume
            Me.DefaultPosition = .DefaultPosition
            _pool = .Pool
            _full = .Full
            _exact = .Exact
            _locked = .Locked
            _mixPosition = .MixPosition
            If _mixPosition Then
                _mixVolume = .MixVolume
                ' A mix position needs at least as much mix volume as it uses, so mix volume 100
                ' with used volume 150 throws.
                If _mixVolume < _volume Then
                    Throw New MDLException(MDLExceptionType.UsedMoreVolumeThanAvailableInMixPosition)
                End If
            End If
            ' Mix cannot be combined with full or pool; this check runs after the volume check.
            If _pool OrElse _full Then
                If _mixPosition Then
                    Throw New MDLException(MDLExceptionType.MixCannotBeCombinedWithFullOrPool)
                End If
            End If
        End With
    End Sub

    Public Sub AddToPosition(ByVal content As String, ByVal volume As Integer, ByVal pool As Boolean, ByVal full As Boolean, ByVal locked As Boolean, ByVal exact As Boolean)
        ' Only the content is checked, ignoring case, before the volume is added, so 50 plus 30
        ' gives 80.
        If String.Compare(_content, content, True) <> 0 Then
            Throw New MDLException(MDLExceptionType.PositionDoesNotContainSameContent, _name)
        End If
        _volume += volume
    End Sub

    ''' <summary>
    ''' Merges another use of this variable from a section: content must match ignoring case, and
    ''' Full and Exact must be equal, otherwise it throws.
    ''' </summary>
    Public Sub AddToPosition(ByVal mdlSectionPosition As MDLSectionPositionVariable)
        If String.Compare(_content, mdlSectionPosition.Content, True) <> 0 Then
            Throw New MDLException(MDLExceptionType.PositionDoesNotContainSameContent, _name)
        End If

        If _full <> mdlSectionPosition.Full Then
            Throw New MDLException(MDLExceptionType.PositionIsNotCompatible, _name)
        End If
        If _exact <> mdlSectionPosition.Exact Then
            Throw New MDLException(MDLExceptionType.PositionIsNotCompatible, _name)
        End If

        ' Adds the section's Volume. A mix contribution also adds its mix volume and turns this
        ' variable into a mix position, which is rejected when this variable is full.
        _volume += mdlSectionPosition.Volume
        If mdlSectionPosition.MixPosition Then
            _mixVolume += mdlSectionPosition.MixVolume
            _mixPosition = True
            If _full Then
                Throw New MDLException(MDLExceptionType.PositionIsNotCompatible, _name)
            End If
        End If
        ' A default from the section replaces this one only while this variable is not fixed. It
        ' goes through the setter, so a prefixed value makes the variable fixed and later sections
        ' can no longer override it.
        If mdlSectionPosition.IsDefaultPositionAvailable AndAlso Not Me.FixedPosition Then
            Me.DefaultPosition = mdlSectionPosition.DefaultPosition
        End If
    End Sub

    Public Function IsDefaultPositionAvailable() As Boolean
        Return _defaultPosition.Length > 0
    End Function

    ''' <summary>
    ''' Joins lowercased content, a "Full" marker when full, the lowercased region name and, if
    ''' properties exist, their Key, separated by carriage returns. Content "Buffer", full, region
    ''' "RackA" and no properties give "buffer", CR, "Full", CR, "racka". Variables differing only
    ''' in letter case of content or region get the same key.
    ''' </summary>
    Public Function CreateKey() As String
        'create the sort key for the given position variable
        Dim key As New StringBuilder()
        key.Append(_content.ToLower)
        key.Append(ChrW(13))
        If _full Then
            key.Append("Full")
            key.Append(ChrW(13))
        End If
        key.Append(_regionName.ToLower)
        If _properties.Count > 0 Then
            key.Append(ChrW(13))
            key.Append(_properties.Key)
        End If
        Return key.ToString
    End Function

    ''' <summary>
    ''' Must run on every variable before MDLMethodPositionVariableComparer sorts them, since the
    ''' comparer reads the stored sort properties and index directly.
    ''' </summary>
    Friend Sub PrepareForSort(ByVal defaultSortIndex As Integer, ByVal firstSortKey As String, ByVal secondSortKey As String)
        Dim sortKeys() As String = {firstSortKey, secondSortKey}
        Dim i As Integer = 0
        _defaultSortIndex = defaultSortIndex
        For Each sortKey As String In sortKeys
            If sortKey Is Nothing OrElse sortKey = "" Then
                _sortByProperties(i) = Nothing
            ElseIf String.Compare(sortKey, MDLMethodPositionVariable.SORTBY_CONTENT) = 0 Then
                _sortByProperties(i) = New MDLMethodPositionProperty(MDLMethodPositionVariable.SORTBY_CONTENT, _content)
            Else
                If _properties.Contains(sortKey) Then
                    _sortByProperties(i) = _properties.Item(sortKey)
                Else
                    _sortByProperties(i) = Nothing
                End If
            End If
            i += 1
        Next
    End Sub

    ''' <summary>
    ''' Compares two prepared variables on their first sort property, then their second, each by
    ''' value with that column's SortOrder.
    ''' </summary>
    Public Class MDLMethodPositionVariableComparer
        Implements System.Collections.IComparer
        Private _propertyComparers(1) As MDLMethodPositionProperty.PropertyComparer

        Public Sub New(ByVal column1Order As System.Windows.Forms.SortOrder, ByVal column2Order As System.Windows.Forms.SortOrder)
            Me._propertyComparers(0) = New MDLMethodPositionProperty.PropertyComparer(MDLMethodPositionProperty.PropertySortBy.Value, column1Order)
            Me._propertyComparers(1) = New MDLMethodPositionProperty.PropertyComparer(MDLMethodPositionProperty.PropertySortBy.Value, column2Order)
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim pvX As MDLMethodPositionVariable = CType(x, MDLMethodPositionVariable)
            Dim pvY As MDLMethodPositionVariable = CType(y, MDLMethodPositionVariable)
            Dim result As Integer
            For i As Integer = 0 To 1
                result = Me._propertyComparers(i).Compare(pvX._sortByProperties(i), pvY._sortByProperties(i))
                If result <> 0 Then Return result
            Next
            ' Ties fall back to the difference of default sort indices, so indices 3 and 5 give -2
            ' and x sorts first, keeping the prior order.
            If result = 0 Then
                result = pvX._defaultSortIndex - pvY._defaultSortIndex
            End If
            Return result
        End Function
    End Class

End Class

''' <summary>
''' Keyed collection of position variables with a case-insensitive comparer passed to its base. Keys
''' are either the name or "name@scope", such as "Sample1@Sub2", so one name can appear under
''' several scopes as distinct keys.
''' </summary>
Public Class MDLMethodPositionVariableList : Inherits OrderedCollection

    Friend Sub New()
        MyBase.New(StringComparer.InvariantCultureIgnoreCase)
    End Sub

    Public Overloads Sub Add(ByVal positionVariable As MDLMethodPositionVariable)
        MyBase.Add(positionVariable.Name, positionVariable)
    End Sub

    ''' <summary>
    ''' Scoped entries must be read, tested and removed with the same name and scope pair, since the
    ''' key is the joined string.
    ''' </summary>
    Public Overloads Sub Add(ByVal positionVariable As MDLMethodPositionVariable, ByVal scope As String)
            MyBase.Add(positionVariable.Name & "@" & scope, positionVariable)
    End Sub

    Public Overloads Sub Remove(ByVal name As String)
        MyBase.Remove(name)
    End Sub
    Public Overloads Sub Remove(ByVal name As String, ByVal scope As String)
        MyBase.Remove(name & "@" & scope)
    End Sub
    Public Overloads Sub Remove(ByVal index As Integer)
        MyBase.Remove(index)
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal name As String) As MDLMethodPositionVariable
        Get
            Return DirectCast(MyBase.Item(name), MDLMethodPositionVariable)
        End Get
    End Property
    Default Public Overloads ReadOnly Property Item(ByVal name As String, ByVal scope As String) As MDLMethodPositionVariable
        Get
            Return DirectCast(MyBase.Item(name & "@" & scope), MDLMethodPositionVariable)
        End Get
    End Property
    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As MDLMethodPositionVariable
        Get
            Return DirectCast(MyBase.Item(index), MDLMethodPositionVariable)
        End Get
    End Property

    Public Function ContainsVariable(ByVal name As String) As Boolean
        Return MyBase.ContainsKey(name)
    End Function

    Public Function ContainsVariable(ByVal name As String, ByVal scope As String) As Boolean
        Return MyBase.ContainsKey(name & "@" & scope)
    End Function

    ''' <summary>
    ''' Returns all stored values as a typed MDLMethodPositionVariable array built by
    ''' BaseGetAllValues.
    ''' </summary>
    Friend Function GetPositionArray() As MDLMethodPositionVariable()
        Return CType(BaseGetAllValues(GetType(MDLMethodPositionVariable)), MDLMethodPositionVariable())
    End Function
End Class
End Namespace
