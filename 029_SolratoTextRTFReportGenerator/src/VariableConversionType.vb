''' <summary>
''' Enumeration used to specifie variable number conversion style
''' </summary>
''' <remarks>
'''    This Enum is used as an input parameter to a method used to
'''    replace a string in the report.<br/>
'''    It will specifie if the value of the replace string are going to
'''    be converted to a more user friendly way according to your 
'''    application settings e.g.Thousander separator.
''' </remarks>
''' <seealso cref="RTFReport">RTFReport</seealso>
''' <seealso cref="CycleEventIds">CycleEventIds</seealso>
''' <seealso cref="CycleEventParameters">CycleEventParameters</seealso>
Enum VariableConversionType
    ''' <summary>
    ''' Declared without an access modifier, so it is Friend. Values are implicit, Leave is 0
    ''' and Convert is 1, so Leave is the default.
    ''' </summary>
    Leave
    Convert
End Enum
