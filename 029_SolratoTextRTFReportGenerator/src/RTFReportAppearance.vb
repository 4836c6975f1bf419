''' <summary>
''' Enumeration used to specifie the layout of the report.
''' Only used when the report is saved as a RTF file.
''' <seealso cref="RTFReport">RTFReport</seealso>
''' </summary>
''' <remarks>
''' <overloads>The RTFReport has two layout formats.</overloads>
''' <seealso cref="RTFReport">RTFReport</seealso>
''' <seealso cref="VariableFileType">VariableFileType</seealso>
''' <seealso cref="RTFReportExceptionType">RTFReportExceptionType</seealso>
''' <seealso cref="CycleEventIds">CycleEventIds</seealso>
''' <seealso cref="CycleEventParameters">CycleEventParameters</seealso>

Public Enum RTFReportAppearance
    ''' <summary>
    ''' Normal is 0, so an unassigned field or variable of this type holds Normal.
    ''' </summary>
    Normal = 0
    ' Normal appearance is like a text document with variable text width. A nice layout for viewing.
    Flat = 1
    ' Word wrap is off. The text width is fixed. The layout is NOT nice for viewing but 
    ' is er better handle by Excel 97 for import.
End Enum
