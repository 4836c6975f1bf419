''' <summary>
''' Two export targets: XML is 0 and Excel is 1.
''' </summary>
Public Enum ExportFormats
	XML
	Excel
   End Enum
