Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml

Imports Solrato.ExceptionManagement
Imports Solrato.Utility
Imports Solrato.XmlManagement

#Region "class XmlBag"
''' <summary>
''' Represents a hashtable that contain key-value items. It supports
''' serialization to XML data and transfer to different value type.
''' Datatype stored in the hashtable item can be switched (from integer to string, etc.)
''' XmlBag implements IConfigurationSectionHandler, what enables it
''' to read configuration values out of a config.xml file.
''' </summary>
Public Class XmlBag
	Implements IConfigurationSectionHandler	' to read configuration values out of a config.xml file
	Implements IXmlSerializable				' to be serialized to the config.xml
	Implements ICloneable
	Implements IEnumerable
	Implements ISimpleBagReader

	Private _hashtable As OrderedKeyHashtable
	Private _dirty As Boolean
	Private _name As String
	Private _caseSensitive As Boolean
	Private _readOnly As Boolean
	Private _readOnlyName As Boolean

	Public Const XMLBAG_TAG As String = "xmlBag"

	Private Const _XML_VERSION As String = "1.0"
	Private Const _XML_ENCODING As String = "iso8859-1"
	Private Const _XMLBAGFILE_TAG As String = "xmlBagFile"
	Private Const _KEY_ATTRIBUTE As String = "key"
	Private Const _VALUE_ATTRIBUTE As String = "value"
	Private Const _NAME_ATTRIBUTE As String = "name"
	Private Const _READONLY_ATTRIBUTE As String = "readOnly"
	Private Const _READONLYNAME_ATTRIBUTE As String = "readOnlyName"
	Private Const _CASESENSITIVE_ATTRIBUTE As String = "caseSensitive"
	Private Const _ITEM_STRING As String = "string"
	Private Const _ITEM_INTEGER As String = "integer"
	Private Const _ITEM_LONG As String = "long"
	Private Const _ITEM_BOOLEAN As String = "boolean"
	Private Const _ITEM_DOUBLE As String = "double"
	Private Const _ITEM_XMLBAG As String = "xmlBagItem"
	Private Const _VALUE_TRUE As String = "true"
	Private Const _VALUE_FALSE As String = "false"

	''' <summary>
	''' Gets or sets the name of the bag (an empty string by default). Can be set only
	''' if the name is not read-only. As soon as the name gets 
	''' set, it cannot be changed anymore.
	''' </summary>
	''' <value>New XmlBag name.</value>
	Public Property Name() As String
		Get
			Return _name
		End Get
		Set(ByVal Value As String)
			' The name check comes first, so a bag created with New(name) throws here even if
			' it is also ReadOnly. A plain ReadOnly bag ignores the assignment silently.
			If _readOnlyName Then
				Throw New SolratoException(XmlBagExceptionType.NameIsReadOnly.ToString())
			End If
			' Assigning the current name does not mark the bag dirty.
			If Not _readOnly AndAlso Value <> _name Then
				_dirty = True
				_name = Value
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the flag that indicates if any of the hashtable values have been
	''' modified after loading it from a configuration file.
	''' The setting of this flag can be indirectly influenced by the property 
	''' <see cref="ReadOnly" />. When reading whether Dirty is set or not, this includes 
	''' any recursively nested XmlBags. When setting the Dirty to false, all nested XmlBags' 
	''' Dirty state is set to false, too.
	''' </summary>
	Public Property Dirty() As Boolean
		Get
			If _dirty Then
				Return True		' avoid expensive recursions if flag is set already
			End If

			' check if any of the values is a dirty XmlBag
			For Each value As Object In _hashtable.Values
				If TypeOf value Is XmlBag AndAlso DirectCast(value, XmlBag).Dirty Then
					Return True
				End If
			Next

			' Reaching this line means neither this bag nor any nested bag is dirty, so the
			' result is False.
			Return _dirty
		End Get
		Set(ByVal value As Boolean)
			' A read-only bag keeps its own flag, but its nested bags are still reached.
			If Not _readOnly Then
				_dirty = value
			End If
			' Setting True marks only this bag. Setting False also clears nested bags, but a
			' read-only nested bag ignores the setter and keeps its flag, so the parent still
			' reports Dirty afterwards.
			If Not value Then
				' set value cascadingly on all nested XmlBags if not reset only
				For Each theValue As Object In _hashtable.Values
					If TypeOf theValue Is XmlBag Then
						DirectCast(theValue, XmlBag).Dirty = value
					End If
				Next
			End If
		End Set
	End Property

	''' <summary>
	''' ReadOnly controls, whether the user is allowed to make changes to the various contents
	''' of this class. This especially means, whether the <see cref="Name" /> property can 
	''' be changed and whether any of the key-value pairs can be set to value different to
	''' current value.
	''' When reading whether ReadOnly is set or not, this does not include
	''' any recursively nested XmlBags.
	''' </summary>
	Public Property [ReadOnly]() As Boolean
		Get
			Return _readOnly
		End Get
		Set(ByVal Value As Boolean)
			' Only this bag is affected. Nested bags stay writable through GetXmlBag.
			_readOnly = Value
		End Set
	End Property

	''' <summary>
	''' Exposes the keys read-only to page designers in order to allow them to enumerate all 
	''' key for example to create a page from XmlBag items.
	''' </summary>
	Public ReadOnly Property Keys() As ICollection
		Get
			Return _hashtable.Keys
		End Get
	End Property

	''' <summary>
	''' Gets the number of elements contained in the XmlBag.
	''' </summary>
	''' <value>Number of elements contained in the XmlBag.</value>
	Public ReadOnly Property Count() As Integer
		Get
			Return _hashtable.Count
		End Get
	End Property

	''' <summary>
	''' Makes the XmlBag object accessible like a collection indexed by the key values 
	''' (like a hashtable).
	''' </summary>
	''' <value>Value stored in the XmlBag.</value>
	Default Public ReadOnly Property Item(ByVal key As String) As Object
		Get
			' Unlike GetValue, which returns Nothing, a missing key throws here.
			If Not _hashtable.ContainsKey(key) Then
				Throw New SolratoException(XmlBagExceptionType.KeyDoesNotExist.ToString())
			Else
				Return _hashtable(key)
			End If
		End Get
	End Property

	''' <summary>
	''' Gets or sets the flag that determines, whether the values of the keys are read
	''' and written case-sensitively or not. This property can only be set as long as the
	''' XmlBag is empty. Any attempt to set this flag on a nonempty XmlBag will throw an
	''' exception.
	''' </summary>
	''' <value>Boolean flag.</value>
	Public Property CaseSensitive() As Boolean
		Get
			Return _caseSensitive
		End Get
		Set(ByVal value As Boolean)
			' A read-only bag ignores the change without throwing, even when it holds items.
			If value = _caseSensitive OrElse _readOnly Then
				Exit Property	' nothing changes - no difference
			End If
			If _hashtable.Count > 0 Then
				Throw New SolratoException(XmlBagExceptionType.BagMustBeEmptyToChangeCaseSensitivness.ToString())
			End If
			' Swapping the table loses nothing only because the count was checked to be zero
			' above.
			If value Then
				_hashtable = New OrderedKeyHashtable()
			Else
				_hashtable = New OrderedKeyHashtable(StringComparer.InvariantCultureIgnoreCase)
			End If
			_caseSensitive = value
		End Set
	End Property

	''' <summary>
	''' Constructor for a plain XmlBag.
	''' </summary>
	Public Sub New()
		' Keys compare case-insensitively under the invariant culture by default, so "Speed"
		' and "SPEED" address the same item.
		_hashtable = New OrderedKeyHashtable(StringComparer.InvariantCultureIgnoreCase)
		_dirty = False
		_name = ""
		_caseSensitive = False
		_readOnly = False
		_readOnlyName = False
	End Sub

	''' <summary>
	''' Constructor for an existing backed hashtable. All items are read from this node.
	''' </summary>
	''' <param name="node">Node where to get items from.</param>
	Public Sub New(ByVal node As XmlNode)
		Me.New()
		Dim thisNode As XmlNode
		' The node may be the xmlBag element itself, or an element that holds one xmlBag
		' child, such as xmlBagFile, xmlBagItem or a configuration section. If neither holds,
		' thisNode is Nothing and the attribute read below fails.
		If node.Name = XMLBAG_TAG Then
			thisNode = node
		Else
			thisNode = node.SelectSingleNode(XMLBAG_TAG)
		End If
		Dim attr As XmlAttribute = thisNode.Attributes(_NAME_ATTRIBUTE)
		If attr Is Nothing Then
			_name = ""
		Else
			_name = attr.Value
		End If
		attr = thisNode.Attributes(_CASESENSITIVE_ATTRIBUTE)
		' This must run before _readOnly is read and before any item is loaded. The
		' CaseSensitive setter does nothing on a read-only bag and throws once the bag holds
		' items.
		If Not attr Is Nothing AndAlso String.Compare(attr.Value, _VALUE_FALSE, True) <> 0 Then
			CaseSensitive = True
		End If
		attr = thisNode.Attributes(_READONLY_ATTRIBUTE)
		' Any value other than "false", compared ignoring case, sets the flag. For example,
		' "False" leaves it clear while "yes" sets it.
		If Not attr Is Nothing AndAlso String.Compare(attr.Value, _VALUE_FALSE, True) <> 0 Then
			_readOnly = True
		End If
		attr = thisNode.Attributes(_READONLYNAME_ATTRIBUTE)
		If Not attr Is Nothing AndAlso String.Compare(attr.Value, _VALUE_FALSE, True) <> 0 Then
			_readOnlyName = True
		End If

		' Every child node is read as an item, so each must be an element named after a
		' supported type and carrying a key attribute.
		For Each child As XmlNode In thisNode.ChildNodes
			ReadKeyValueItem(child)
		Next
	End Sub

	''' <summary>
	''' Is used especially for XmlBags that are created inside a program.
	''' Constructs an empty XmlBag with a name and readOnly flag for the Name.
	''' </summary>
	Public Sub New(ByVal name As String)
		Me.New()
		' The field is set instead of the property, so the new bag is not marked dirty. From
		' here on the Name setter throws.
		_name = name
		_readOnlyName = True
	End Sub

	''' <summary>
	''' Gets the value associated with the specified key. If not defined already, the defaultValue
	''' is added to the list of the keys and the defaultValue is returned.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <param name="defaultValue">Default value used if key is not defined.</param>
	''' <returns>Boolean value associated with the specified key or defaultValue,
	'''		if value is not defined yet).</returns>
	Public Function GetBoolean(ByVal key As String, ByVal defaultValue As Boolean) As Boolean Implements ISimpleBagReader.GetBoolean
		' On a missing key the default is added even when the bag is read-only, and _dirty is
		' not set, so IsDirty does not report it. The added key is still written by the next
		' Save or ToXml. A stored value of another type is not converted: the default is
		' returned and the stored value stays.
		If _hashtable.ContainsKey(key) Then
			Dim value As Object = _hashtable(key)
			If TypeOf value Is Boolean Then
				Return DirectCast(value, Boolean)
			End If
			' wrong datatype - return default value
			Return defaultValue
		End If
		' key not yet defined - add it and set default value
		_hashtable.Add(key, defaultValue)
		Return defaultValue
	End Function

	''' <summary>
	''' Gets the value associated with the specified key. If not defined already,
	''' an exception is raised.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <returns>Boolean value associated with the specified key.</returns>
	Public Function GetBoolean(ByVal key As String) As Boolean
		If Not _hashtable.ContainsKey(key) Then
			' The throwing overloads never add the key. A missing key or a wrong type raises
			' ApplicationManagementException, unlike the indexer, which raises
			' SolratoException.
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyDoesNotExist, New String() {_name, key})
		End If
		Dim value As Object = _hashtable(key)
		If TypeOf value Is Boolean Then
			Return DirectCast(value, Boolean)
		Else
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyTypeMismatch, New String() {_name, key, "Boolean <> " & value.GetType.ToString()})
		End If
	End Function

	''' <summary>
	''' Gets the value associated with the specified key. If not defined already, the defaultValue
	''' is added to the list of the keys and the defaultValue is returned.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <param name="defaultValue">Default value used if key is not defined.</param>
	''' <returns>Double value associated with the specified key or defaultValue,
	'''		if value is not defined yet).</returns>
	Public Function GetDouble(ByVal key As String, ByVal defaultValue As Double) As Double Implements ISimpleBagReader.GetDouble
		If _hashtable.ContainsKey(key) Then
			Dim value As Object = _hashtable(key)
			If TypeOf value Is Double Then
				Return DirectCast(value, Double)
			End If
			' wrong datatype - return default value
			Return defaultValue
		End If
		' key not yet defined - add it and set default value
		_hashtable.Add(key, defaultValue)
		Return defaultValue
	End Function

	''' <summary>
	''' Gets the value associated with the specified key. If not defined already,
	''' an exception is raised.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <returns>Double value associated with the specified key.</returns>
	Public Function GetDouble(ByVal key As String) As Double
		If Not _hashtable.ContainsKey(key) Then
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyDoesNotExist, New String() {_name, key})
		End If
		Dim value As Object = _hashtable(key)
		If TypeOf value Is Double Then
			Return DirectCast(value, Double)
		Else
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyTypeMismatch, New String() {_name, key, "Double <> " & value.GetType.ToString()})
		End If
	End Function

	''' <summary>
	''' Gets the value associated with the specified key. If not defined already, the defaultValue
	''' is added to the list of the keys and the defaultValue is returned.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <param name="defaultValue">Default value used if key is not defined.</param>
	''' <returns>Integer value associated with the specified key or defaultValue,
	'''		if value is not defined yet).</returns>
	Public Function GetInteger(ByVal key As String, ByVal defaultValue As Integer) As Integer Implements ISimpleBagReader.GetInteger
		' Only a boxed Integer matches. A Long 5 stored under the key yields the default
		' rather than a conversion.
		If _hashtable.ContainsKey(key) Then
			Dim value As Object = _hashtable(key)
			If TypeOf value Is Integer Then
				Return DirectCast(value, Integer)
			End If
			' wrong datatype - return default value
			Return defaultValue
		End If
		' key not yet defined - add it and set default value
		_hashtable.Add(key, defaultValue)
		Return defaultValue
	End Function

	''' <summary>
	''' Gets the value associated with the specified key. If not defined already,
	''' an exception is raised.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <returns>Integer value associated with the specified key.</returns>
	Public Function GetInteger(ByVal key As String) As Integer
		If Not _hashtable.ContainsKey(key) Then
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyDoesNotExist, New String() {_name, key})
		End If
		Dim value As Object = _hashtable(key)
		If TypeOf value Is Integer Then
			Return DirectCast(value, Integer)
		Else
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyTypeMismatch, New String() {_name, key, "Integer <> " & value.GetType.ToString()})
		End If
	End Function

	''' <summary>
	''' Gets the value associated with the specified key. If not defined already, the defaultValue
	''' is added to the list of the keys and the defaultValue is returned.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <param name="defaultValue">Default value used if key is not defined.</param>
	''' <returns>Long value associated with the specified key or defaultValue,
	'''		if value is not defined yet).</returns>
	Public Function GetLong(ByVal key As String, ByVal defaultValue As Long) As Long Implements ISimpleBagReader.GetLong
		If _hashtable.ContainsKey(key) Then
			Dim value As Object = _hashtable(key)
			If TypeOf value Is Long Then
				Return DirectCast(value, Long)
			End If
			' wrong datatype - return default value
			Return defaultValue
		End If
		' key not yet defined - add it and set default value
		_hashtable.Add(key, defaultValue)
		Return defaultValue
	End Function

	''' <summary>
	''' Gets the value associated with the specified key. If not defined already,
	''' an exception is raised.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <returns>Long value associated with the specified key.</returns>
	Public Function GetLong(ByVal key As String) As Long
		If Not _hashtable.ContainsKey(key) Then
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyDoesNotExist, New String() {_name, key})
		End If
		Dim value As Object = _hashtable(key)
		If TypeOf value Is Long Then
			Return DirectCast(value, Long)
		Else
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyTypeMismatch, New String() {_name, key, "Long <> " & value.GetType.ToString()})
		End If
	End Function

	''' <summary>
	''' Gets the value associated with the specified key. If not defined already, the defaultValue
	''' is added to the list of the keys and the defaultValue is returned.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <param name="defaultValue">Default value used if key is not defined.</param>
	''' <returns>String value associated with the specified key or defaultValue,
	'''		if value is not defined yet).</returns>
	Public Function GetString(ByVal key As String, ByVal defaultValue As String) As String Implements ISimpleBagReader.GetString
		If _hashtable.ContainsKey(key) Then
			Dim value As Object = _hashtable(key)
			If TypeOf value Is String Then
				Return DirectCast(value, String)
			End If
			' wrong datatype - return default value
			Return defaultValue
		End If
		' key not yet defined - add it and set default value
		_hashtable.Add(key, If(defaultValue, ""))
		Return defaultValue
	End Function

	''' <summary>
	''' Gets the value associated with the specified key. If not defined already, the defaultValue
	''' is added to the list of the keys and the defaultValue is returned. If the key existed,
	''' keyExisted will be set to true, else false.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <param name="defaultValue">Default value used if key is not defined.</param>
	''' <param name="keyExisted">true if key had existed, false otherwise.</param>
	''' <returns>String value associated with the specified key or defaultValue,
	'''		if value is not defined yet).</returns>
	Public Function GetString(ByVal key As String, ByVal defaultValue As String, ByRef keyExisted As Boolean) As String
		' keyExisted is True even when the stored value has another type and the default is
		' returned.
		If _hashtable.ContainsKey(key) Then
			keyExisted = True
			Dim value As Object = _hashtable(key)
			If TypeOf value Is String Then
				Return DirectCast(value, String)
			End If
			' wrong datatype - return default value
			Return defaultValue
		End If
		keyExisted = False
		' key not yet defined - add it and set default value
		_hashtable.Add(key, If(defaultValue, ""))
		Return defaultValue
	End Function

	''' <summary>
	''' Gets the value associated with the specified key. If not defined already,
	''' an exception is raised.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <returns>String value associated with the specified key.</returns>
	Public Function GetString(ByVal key As String) As String
		If Not _hashtable.ContainsKey(key) Then
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyDoesNotExist, New String() {_name, key})
		End If
		Dim value As Object = _hashtable(key)
		If TypeOf value Is String Then
			Return DirectCast(value, String)
		Else
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.RequestedXmlBagKeyTypeMismatch, New String() {_name, key, "String <> " & value.GetType.ToString()})
		End If
	End Function

	''' <summary>
	''' Gets the XmlBag value associated with the specified key. If not defined or if 
	''' the value stored under key is not an XmlBag, null is returned.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <returns>XmlBag associated with the specified key or null.</returns>
	Public Function GetXmlBag(ByVal key As String) As XmlBag
		If _hashtable.ContainsKey(key) Then
			Dim value As Object = _hashtable(key)
			If TypeOf value Is XmlBag Then
				Return CType(value, XmlBag)
			Else
				Return Nothing
			End If
		End If
		' key not yet defined
		Return Nothing
	End Function

	''' <summary>
	''' Gets the value associated with the specified key. If not defined, the value
	''' Nothing is returned.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <returns>Value associated with the specified key or Nothing,
	'''		if value is not defined yet).</returns>
	Public Function GetValue(ByVal key As String) As Object
		If _hashtable.ContainsKey(key) Then
			Return _hashtable(key)
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Returns the value of the given key. If key does not exist or if it is not an integer
	''' the return value is false and the value of returnValue remains unchanged.
	''' </summary>
	Public Function PeekInteger(ByVal key As String, ByRef returnValue As Integer) As Boolean
		If _hashtable.ContainsKey(key) Then
			Dim value As Object = _hashtable(key)
			If TypeOf value Is Integer Then
				returnValue = CType(value, Integer)
				Return True
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' Sets the the value associated to the specified Boolean key. If the key is not yet
	''' defined, it is added to the end of the list of keys. If the value has to be modified
	''' to be different from the current value, the <see cref="Dirty" /> flag is turned on to 
	''' allow serializing the XmlBag. If the XmlBag has the <see cref="[ReadOnly]" /> flag set,
	''' nothing will get modified.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <param name="newValue">Value to be stored as value of the passed key.</param>
	Public Sub SetBoolean(ByVal key As String, ByVal newValue As Boolean)
		If _readOnly Then Return
		If _hashtable.ContainsKey(key) Then
			Dim value As Object = _hashtable(key)
			' A value of another type is replaced and marks the bag dirty. An equal value of
			' the same type leaves _dirty as it was.
			If TypeOf value Is Boolean Then
				If CType(value, Boolean) <> newValue Then
					_dirty = True
				End If
			Else
				_dirty = True
			End If
			_hashtable(key) = newValue
		Else
			_dirty = True
			_hashtable.Add(key, newValue)
		End If
	End Sub

	''' <summary>
	''' Sets the the value associated to the specified Double key. If the key is not yet
	''' defined, it is added to the end of the list of keys. If the value has to be modified
	''' to be different from the current value, the <see cref="Dirty" /> flag is turned on to 
	''' allow serializing the XmlBag. If the XmlBag has the <see cref="[ReadOnly]" /> flag set,
	''' nothing will get modified.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <param name="newValue">Value to be stored as value of the passed key.</param>
	Public Sub SetDouble(ByVal key As String, ByVal newValue As Double)
		If _readOnly Then Return
		If _hashtable.ContainsKey(key) Then
			Dim value As Object = _hashtable(key)
			If TypeOf value Is Double Then
				' NaN compares unequal to itself, so storing Double.NaN over NaN still marks
				' the bag dirty.
				If CType(value, Double) <> newValue Then
					_dirty = True
				End If
			Else
				_dirty = True
			End If
			_hashtable(key) = newValue
		Else
			_dirty = True
			_hashtable.Add(key, newValue)
		End If
	End Sub

	''' <summary>
	''' Sets the value associated to the specified Integer key. If the key is not yet
	''' defined, it is added to the end of the list of keys. If the value has to be modified
	''' to be different from the current value, the <see cref="Dirty" /> flag is turned on 
	''' to allow serializing the XmlBag. If the XmlBag has the <see cref="[ReadOnly]" /> flag set,
	''' nothing will get modified.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <param name="newValue">Value to be stored as value of the passed key.</param>
	Public Sub SetInteger(ByVal key As String, ByVal newValue As Integer)
		If _readOnly Then Return
		If _hashtable.ContainsKey(key) Then
			Dim value As Object = _hashtable(key)
			' Integer and Long count as different types. SetInteger(k, 5) over a stored Long 5
			' marks the bag dirty and changes the stored type, which changes the XML element
			' from long to integer.
			If TypeOf value Is Integer Then
				If CType(value, Integer) <> newValue Then
					_dirty = True
				End If
			Else
				_dirty = True
			End If
			_hashtable(key) = newValue
		Else
			_dirty = True
			_hashtable.Add(key, newValue)
		End If
	End Sub

	''' <summary>
	''' Sets the value associated to the specified Long key. If the key is not yet
	''' defined, it is added to the end of the list of keys. If the value has to be modified
	''' to be different from the current value, the <see cref="Dirty" /> flag is turned on 
	''' to allow serializing the XmlBag. If the XmlBag has the <see cref="[ReadOnly]" /> flag set,
	''' nothing will get modified.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <param name="newValue">Value to be stored as value of the passed key.</param>
	Public Sub SetLong(ByVal key As String, ByVal newValue As Long)
		If _readOnly Then Return
		If _hashtable.ContainsKey(key) Then
			Dim value As Object = _hashtable(key)
			If TypeOf value Is Long Then
				If CType(value, Long) <> newValue Then
					_dirty = True
				End If
			Else
				_dirty = True
			End If
			_hashtable(key) = newValue
		Else
			_dirty = True
			_hashtable.Add(key, newValue)
		End If
	End Sub

	''' <summary>
	''' Sets the value associated to the specified String key. If the key is not yet
	''' defined, it is added to the end of the list of keys. If the value has to be modified
	''' to be different from the current value, the <see cref="Dirty" /> flag is turned on 
	''' to allow serializing the XmlBag. If the XmlBag has the <see cref="[ReadOnly]" /> flag set,
	''' nothing will get modified.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <param name="newValue">Value to be stored as value of the passed key.</param>
	Public Sub SetString(ByVal key As String, ByVal newValue As String)
		If _readOnly Then Return
		' Nothing is stored as String.Empty, so the key keeps the String type and is written
		' as a string element.
		If newValue Is Nothing Then
			newValue = ""
		End If
		If _hashtable.ContainsKey(key) Then
			Dim value As Object = _hashtable(key)
			If TypeOf value Is String Then
				If CType(value, String) <> newValue Then
					_dirty = True
				End If
			Else
				_dirty = True
			End If
			_hashtable(key) = newValue
		Else
			_dirty = True
			_hashtable.Add(key, newValue)
		End If
	End Sub

	''' <summary>
	''' Sets the XmlBag value associated to the specified key. If not defined already, the 
	''' key newValue pair is added to the hashtable. If the value has to be modified
	''' to be different from the current value, the <see cref="Dirty" /> flag is turned on 
	''' to allow serializing the XmlBag. If the XmlBag has the <see cref="[ReadOnly]" /> flag set,
	''' nothing will get modified.
	''' </summary>
	''' <param name="key">Key of the Hashtable.</param>
	''' <param name="newValue">XmlBag to be stored as value of the passed key.</param>
	Public Sub SetXmlBag(ByVal key As String, ByVal newValue As XmlBag)
		If _readOnly Then Return
		' An already existing XmlBag doesn't have to be touched at all, because the only modifiable
		' things are the Dirty and ReadOnly flags. For both these flags, they are automatically checked
		' whenever asking the XmlBag.
		' The value is updated, so in case the dirty flags need to be set, it can be found then.
		' This also handles the case of assigning an entirely new XmlBag
		If _hashtable.ContainsKey(key) Then
			' Replacing one bag with another does not set _dirty here. That change is only
			' reported through the new bag's own Dirty flag. Replacing a non-bag value, or
			' adding a key, does mark this bag.
			If Not TypeOf _hashtable(key) Is XmlBag Then
				_dirty = True
			End If
			_hashtable(key) = newValue
		Else
			_dirty = True
			_hashtable.Add(key, newValue)
		End If
	End Sub

	''' <summary>
	''' Removes the value for the key specified to the caller from the underlaying
	''' collection and causes setting of the dirty flag. An exception is raised
	''' when the key doesn't exist.
	''' </summary>
	''' <param name="key">The keyname of the item to be removed from the collection.</param>
	Public Sub RemoveItem(ByVal key As String)
		' On a read-only bag the call returns silently, even for a missing key. Only a
		' writable bag throws on a missing key.
		If _readOnly Then Return
		If _hashtable.ContainsKey(key) Then
			_hashtable.Remove(key)
			_dirty = True
		Else
			Throw New SolratoException(XmlBagExceptionType.KeyDoesNotExist.ToString())
		End If
	End Sub

	''' <summary>
	''' Checks for a specified key in the underlaying collection. If the key doesn't exist
	''' false will returned else true.
	''' </summary>
	''' <param name="key">The keyname of the item to be checked.</param>
	''' <returns>true if the key exists else false.</returns>
	Public Function ContainsKey(ByVal key As String) As Boolean
		Return _hashtable.ContainsKey(key)
	End Function

	''' <summary>
	''' Will clear all items out of the underlaying collection.
	''' </summary>
	Public Sub Clear()
		If _readOnly Then Return
		' Clearing an empty bag leaves it clean.
		If _hashtable.Count > 0 Then
			_hashtable.Clear()
			_dirty = True
		End If
	End Sub

	''' <summary>
	''' Saves the XmlBag to file system.
	''' </summary>
	''' <param name="fileName"></param>
	Public Sub Save(ByVal fileName As String)
		Dim xmlDocument As New XmlDocument()
		Dim xmlDeclaration As XmlNode = xmlDocument.CreateXmlDeclaration(_XML_VERSION, _XML_ENCODING, String.Empty)
		xmlDocument.AppendChild(xmlDeclaration)
		' Create the header Element
		Dim header As XmlElement = xmlDocument.CreateElement(_XMLBAGFILE_TAG)
		' Add the header to the XmlDocument
		xmlDocument.AppendChild(header)

		' Finally, save the file
		header.AppendChild(CreateXMLNode(xmlDocument))
		' Flags are cleared only after the file is written, so a failed save leaves the bag
		' dirty.
		xmlDocument.Save(fileName)
		Dirty = False		' clear all the dirty flags
	End Sub

	''' <summary>
	''' Loads the XmlBag from a file system.
	''' </summary>
	''' <param name="fileName"></param>
	''' <returns></returns>
	Public Shared Function Load(ByVal fileName As String) As XmlBag
		Dim xmlDoc As New XmlDocument()
		xmlDoc.Load(fileName)
		' The file root must be xmlBagFile with the bag's xmlBag element as its child, as Save
		' writes it. A bag loaded this way starts clean.
		Dim node As XmlNode = xmlDoc.SelectSingleNode(_XMLBAGFILE_TAG)
		Return New XmlBag(node)
	End Function

#Region "Public Methods in Autogeneration Region"

	''' <summary>
	''' Creates a copy of the XmlBag, also copying the Dirty and Readonly flags 
	''' and values recursively.
	''' </summary>
	Public Function Clone() As XmlBag
		' Cloning goes through XML, so nested bags become new instances. The name, case
		' sensitivity and both read-only flags travel as attributes.
		Dim xmlDocument As New XmlDocument()
		Dim xmlDeclaration As XmlNode = xmlDocument.CreateXmlDeclaration(_XML_VERSION, _XML_ENCODING, String.Empty)
		xmlDocument.AppendChild(xmlDeclaration)
		Dim rootNode As XmlNode = CreateXMLNode(xmlDocument)
		' We add it to the document to be sure it is preserved 
		xmlDocument.AppendChild(rootNode)
		Dim returnValue As New XmlBag(rootNode)
		If Me.Dirty Then
			' Dirty flags are not written to XML, so the round-trip above yields a clean copy.
			' They are copied afterwards only when something in this tree is dirty.
			CloneCopyDirtyFlagsRecursiveTo(returnValue)
		End If
		Return returnValue
	End Function

	''' <summary>
	''' Converts an xml node with key and value into a key value pair which is stored in the
	''' underlying hashtable.
	''' </summary>
	''' <param name="node">Node to be stored as a key-value pair in the hashtable.</param>
	Private Sub ReadKeyValueItem(ByVal node As XmlNode)
		' The element name selects the type. The string, integer, long, boolean and double
		' elements carry a value attribute, and xmlBagItem does not.
		Dim key As String = node.Attributes(_KEY_ATTRIBUTE).Value
		Dim value As Object
		Select Case node.Name
			Case _ITEM_STRING
				value = node.Attributes(_VALUE_ATTRIBUTE).Value
			Case _ITEM_INTEGER
				value = CType(node.Attributes(_VALUE_ATTRIBUTE).Value, Integer)
			Case _ITEM_BOOLEAN
				' Only "true", in any case, gives True, and any other text gives False. The
				' flag attributes on the bag element work the other way round, where anything
				' but "false" counts as true.
				If String.Compare(node.Attributes(_VALUE_ATTRIBUTE).Value, _VALUE_TRUE, True) = 0 Then
					value = True
				Else
					value = False
				End If
			Case _ITEM_DOUBLE
				' Doubles are read with the invariant format, matching what
				' CreateXMLKeyValueItem writes. So 1.5 round-trips as "1.5" regardless of the
				' machine's culture.
				value = Double.Parse(node.Attributes(_VALUE_ATTRIBUTE).Value, NumberStyles.Float, NumberFormatInfo.InvariantInfo)
			Case _ITEM_LONG
				value = CType(node.Attributes(_VALUE_ATTRIBUTE).Value, Long)
			Case _ITEM_XMLBAG
				' A nested bag is stored as an xmlBagItem element that carries only the key,
				' with the bag's own xmlBag element as its child. The XmlNode constructor
				' finds that child by name.
				value = New XmlBag(node)				' important - our constructor
			Case Else
				' Other datatypes are currently not supported.
				Throw New SolratoException(XmlBagExceptionType.UnsupportedDataTypeInXMLNode.ToString())
		End Select
		_hashtable.Add(key, value)
	End Sub

	''' <summary>
	''' Creates a string node from a key-value pair in the XmlDocument.
	''' </summary>
	''' <param name="xmlDocument">The XmlDocument to obtain the CreateElement method.</param>
	''' <param name="key">The item key.</param>
	''' <param name="value">The value to be stored as value of the key.</param>
	''' <returns>The value node element.</returns>
	Private Function CreateXMLKeyValueItem(ByVal xmlDocument As XmlDocument, _
			ByVal key As String, ByVal value As Object) As XmlNode
		Dim keyAttribute As XmlAttribute = xmlDocument.CreateAttribute(_KEY_ATTRIBUTE)
		keyAttribute.Value = key
		Dim valueAttribute As XmlAttribute = xmlDocument.CreateAttribute(_VALUE_ATTRIBUTE)
		Dim itemType As String
		If TypeOf value Is String Then
			valueAttribute.Value = CType(value, String)
			itemType = _ITEM_STRING
		ElseIf TypeOf value Is Integer Then
			valueAttribute.Value = CType(value, Integer).ToString(NumberFormatInfo.InvariantInfo)
			itemType = _ITEM_INTEGER
		ElseIf TypeOf value Is Boolean Then
			If CType(value, Boolean) Then
				valueAttribute.Value = _VALUE_TRUE
			Else
				valueAttribute.Value = _VALUE_FALSE
			End If
			itemType = _ITEM_BOOLEAN
		ElseIf TypeOf value Is Double Then
			valueAttribute.Value = CType(value, Double).ToString(NumberFormatInfo.InvariantInfo)
			itemType = _ITEM_DOUBLE
		ElseIf TypeOf value Is Long Then
			valueAttribute.Value = CType(value, Long).ToString(NumberFormatInfo.InvariantInfo)
			itemType = _ITEM_LONG
		ElseIf TypeOf value Is XmlBag Then
			Dim newElem As XmlElement = xmlDocument.CreateElement(_ITEM_XMLBAG)
			newElem.Attributes.Append(keyAttribute)
			' The nested element gets no value attribute, and the bag's own xmlBag element is
			' its only child.
			newElem.AppendChild(DirectCast(value, XmlBag).CreateXMLNode(xmlDocument))
			Return newElem
		Else
			' Other datatypes are currently not supported.
			Throw New SolratoException(XmlBagExceptionType.UnsupportedDataTypeInHashtable.ToString())
		End If
		' Values of the five simple types end up as an element named after the type, with key
		' and value attributes.
		Dim returnValue As XmlElement = xmlDocument.CreateElement(itemType)
		returnValue.Attributes.Append(keyAttribute)
		returnValue.Attributes.Append(valueAttribute)
		Return returnValue
	End Function

	''' <summary>
	''' Verifies whether or not a given hashtable is case sensitive by adding a new element to it
	''' and seeing if its upper case version is found in the hashtable.
	''' </summary>
	''' <param name="hashtable">The hashtable to verify.</param>
	''' <returns>True if the hashtable is case sensitive, False otherwise.</returns>
	Private Function IsHashtableCaseSensitive(ByVal hashtable As Hashtable) As Boolean
		Const CASE_TEST_STRING As String = "caseSensitiveTest"
		Dim key As String = CASE_TEST_STRING
		Dim randomGen As New Random
		' What is the probability of that many random hits?
		While hashtable.Contains(key) OrElse hashtable.Contains(key.ToUpper)
			Dim sb As New StringBuilder(CASE_TEST_STRING, 30)
			sb.Append(Hex(randomGen.Next(0, Int32.MaxValue)))
			key = sb.ToString
		End While

		' The caller's table is changed only for the test and restored by the Remove below.
		hashtable.Add(key, key)
		' The hashtable is case sensitive if the other case key does not exist
		Dim returnValue As Boolean = Not hashtable.Contains(key.ToUpper)
		hashtable.Remove(key)
		Return returnValue
	End Function

	''' <summary>
	''' This copies the dirty flags recursively from everything nested unter the local element
	''' to the equivalent element in the target object (which is supposed to be a clone of the current
	''' object)
	''' </summary>
	Friend Sub CloneCopyDirtyFlagsRecursiveTo(ByVal bag As XmlBag)
		' The field is assigned directly, so the flag is copied even when the target bag is
		' read-only. The target must hold a bag under every key where this bag holds one, as a
		' result of Clone does. Otherwise GetXmlBag returns Nothing and the recursion fails.
		bag._dirty = _dirty
		For Each item As DictionaryEntry In _hashtable
			If TypeOf item.Value Is XmlBag Then
				DirectCast(item.Value, XmlBag).CloneCopyDirtyFlagsRecursiveTo(bag.GetXmlBag(CType(item.Key, String)))
			End If
		Next
	End Sub

	''' <summary>
	''' Transfers the class with all its values to an XmlDocument object
	''' </summary>
	''' <param name="xmlDocument">The xmlDocument to contain the new node</param>
	''' <returns>The new node containing the class values to be serialized</returns>
	Public Function CreateXMLNode(ByVal xmlDocument As XmlDocument) As XmlNode
		Dim node As XmlElement = xmlDocument.CreateElement(XMLBAG_TAG)
		' The name is always written. The three flags are written only when true, and the
		' reader treats an absent attribute as false.
		node.SetAttribute(_NAME_ATTRIBUTE, _name)
		If _caseSensitive Then
			node.SetAttribute(_CASESENSITIVE_ATTRIBUTE, _VALUE_TRUE)
		End If
		If _readOnly Then
			node.SetAttribute(_READONLY_ATTRIBUTE, _VALUE_TRUE)
		End If
		If _readOnlyName Then
			node.SetAttribute(_READONLYNAME_ATTRIBUTE, _VALUE_TRUE)
		End If
		' to serialize the data from the hash table we will create a Key-Value pair node for each element
		' and append it to the node
		For Each entry As DictionaryEntry In _hashtable
			' Items are written in the table's enumeration order, which is the order they are
			' read back and added.
			node.AppendChild(CreateXMLKeyValueItem(xmlDocument, CType(entry.Key, String), entry.Value))
		Next
		Return node
	End Function

	''' <summary>
	''' Creates a new XmlBag for a given XML configuration section.
	''' </summary>
	''' <param name="parent">The configuration settings in a corresponding parent configuration section.</param>
	''' <param name="configContext">Provides access to the virtual path for the configuration file for ASP.NET 
	'''		and the physical path for Windows applications.</param>
	''' <param name="section">The XmlNode that contains the configuration information from the configuration.
	'''		file. Provides direct access to the XML contents of the configuration section.</param>
	''' <returns>A newly created XmlBag object.</returns>
	Public Function Create(ByVal parent As Object, ByVal configContext As Object, _
			ByVal section As XmlNode) As Object Implements IConfigurationSectionHandler.Create
		' parent and configContext are ignored. The section element must be xmlBag or contain
		' one.
		Return New XmlBag(section)			' We have a special constructor in place
	End Function

	''' <summary>
	''' When true the frame will ask the contents for a serialization on application exit.
	''' </summary>
	''' <value></value>
	''' <remarks></remarks>
	Public ReadOnly Property IsDirty() As Boolean Implements IXmlSerializable.IsDirty
		Get
			Return Dirty
		End Get
	End Property

	''' <summary>
	''' Transfers the class with all its values into string format. Each member is
	''' represented in XML syntax. This allows the class to be serialized and
	''' deserialized into the original class by transferring the string.
	''' </summary>
	''' <returns>Hashtable represented as a string in XML format.</returns>
	Public Function ToXml() As String Implements IXmlSerializable.ToXml
		Dim xmlDocument As New XmlDocument()
		' No XML declaration is added, unlike Save and Clone.
		xmlDocument.AppendChild(CreateXMLNode(xmlDocument))
		Return xmlDocument.OuterXml
	End Function

#End Region		' Public Methods in Autogeneration Region

#Region "Interface Implementations"
	''' <summary>
	''' Implementation of ICloneable.Clone, returning the typed Clone as an object.
	''' </summary>
	''' <returns>A copy of the object.</returns>
	Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
		Return Clone()
	End Function

	''' <summary>
	''' Enumerator for the class, will return all values as a value of DictionaryEntry 
	''' type containing Key and Value.
	''' </summary>
	''' <returns>Enumerator type containing the set of the items.</returns>
	Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
		' Entries are DictionaryEntry pairs with String keys, as
		' CloneCopyDirtyFlagsRecursiveTo and CreateXMLNode expect.
		Return _hashtable.GetEnumerator
	End Function

#End Region		' Interface Implementations

End Class
#End Region		' class XmlBag
