' Defines the log file types, converted to and from text by EnumPropertyTypeConverter.
Imports System.ComponentModel
Imports Solrato.Data.PropertyManagement
Imports Microsoft.VisualBasic

<TypeConverter(GetType(EnumPropertyTypeConverter))> _
Public Enum LogFileType
    <AnyStringAttribute()> None = 0
    Progressive = 1
    TrueProgressive = 2
End Enum
