''' <summary>
''' Enumeration used to specifie the VariableFile output of the RTFReport object
''' <seealso cref="RTFReport">RTFReport</seealso>
''' </summary>
''' <remarks>
''' <overloads>The RTFReport can be saved in two varaible format.</overloads>
''' <seealso cref="RTFReport">RTFReport</seealso>
''' <seealso cref="RTFReportAppearance">RTFReportAppearance</seealso>
''' <seealso cref="RTFReportExceptionType">RTFReportExceptionType</seealso>
''' <seealso cref="CycleEventIds">CycleEventIds</seealso>
''' <seealso cref="CycleEventParameters">CycleEventParameters</seealso>
''' <example>
'''    Generate a BiaReportViewer compatible VariableFile.
''' <code>
'''    Imports Solrato.Text.RTFReportGenerator
''' 
'''    Dim myReport as RTFReport=new RTFReport()
'''    myReport.PopulateVariables()
'''     myReport.SaveVariables("c:\BiaGraph.rep",VariableFileType.BiaRepCompatibleVariableIniFile)
'''</code>
''' </example>
Public Enum VariableFileType
    ''' <summary>
    ''' Values are implicit: HierarchicalResultsAsXml is 0 and BiaRepCompatibleVariableIniFile
    ''' is 1. Reordering the members swaps stored or passed numbers and changes which format is
    ''' the default.
    ''' </summary>
    HierarchicalResultsAsXml   ' Save in hierarchical resultXml format. Suitable for BiaReport and 
    ' to be parsed using XPath functionailty.
    BiaRepCompatibleVariableIniFile    ' Save in flat .Ini format with position=value pair variable info.
    '           Suitable for BiaGraph, BiaText and BiaTable.
End Enum
