' Load string resources for the items of an enum and map them both ways
Friend Class EnumToResourceMap
  Private _enumToStringHashtable As Hashtable
  Private _stringToEnumHashtable As Hashtable
  Private _resourceStringList As Specialized.StringCollection
  Public ReadOnly Property ResourceStringList() As Specialized.StringCollection
    Get
      Return _resourceStringList
    End Get
  End Property

  Public Sub New(ByVal enumType As Type)
    Dim enumValue As Integer
    Dim enumString As String

    ' Both tables compare keys case-insensitively with the invariant culture. In the reverse
    ' table, strings differing only in case count as the same key.
    _enumToStringHashtable = New Hashtable(CaseInsensitiveHashCodeProvider.DefaultInvariant, CaseInsensitiveComparer.DefaultInvariant)
    _stringToEnumHashtable = New Hashtable(CaseInsensitiveHashCodeProvider.DefaultInvariant, CaseInsensitiveComparer.DefaultInvariant)
    _resourceStringList = New Specialized.StringCollection()

    ' Resource ids are the enum's type name, an underscore and the member name; for example member
    ' Red of enum Color looks up Color_Red.
    Dim resourceIdPrefix As String = enumType.Name + "_"
    For Each enumValue In [Enum].GetValues(enumType)
      enumString = StringTable.GetString(resourceIdPrefix + [Enum].GetName(enumType, enumValue))
      _enumToStringHashtable(enumValue) = enumString
      ' If two members yield the same string, the later one overwrites the earlier in the reverse
      ' table, while the list keeps both entries.
      _stringToEnumHashtable(enumString) = enumValue

      _resourceStringList.Add(enumString)
    Next
  End Sub

  Public Function GetEnumValueFromString(ByVal stringValue As String) As Integer
    ' An unknown string returns Nothing from the Hashtable, which CType turns into 0.
    Return CType(_stringToEnumHashtable(stringValue), Integer)
  End Function

  Public Function GetStringFromEnumValue(ByVal enumValue As Integer) As String
    Return CType(_enumToStringHashtable(enumValue), String)
  End Function

End Class
