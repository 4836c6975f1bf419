''' <summary>
''' Rack orderings: by type and name, by name, or by type and ToString value.
''' </summary>
Public Enum RackSortByOptions
   ByTypeAndName
   ByName
   ByTypeAndToStringValue
End Enum
