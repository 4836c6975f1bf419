''' <summary>
''' Ways to order vials, passed with a sort order to Vials.Sort.
''' </summary>
Public Enum VialSortByOptions
   AsDefined
   ByLetters
   ByNumbers
   ByRows
   ByColumns
   ByUsableVolume
   ByLettersAndNumbers
   ByContent
   ByAngle
   ByDisplayName
End Enum
