' Turns a flat key/value list into a typed value object: the ValueType entry picks which value
' class to build, and the min, max, defaultValue and selection entries fill it in. Callers get the
' result as ValueBase, and the protected constructor means only derived classes can create
' instances.
Imports System.Diagnostics.CodeAnalysis

Imports Solrato
Imports Solrato.MethodRun.Util

Public Class BaseSettings

    ''' <summary>
    ''' Creates a valueType object according to the type of the value
    ''' defined in the method library
    ''' </summary>
    Protected Shared Function CreateValueType( _
            ByVal settings As KeyValueList) As ValueBase

        Dim booleanValue As BooleanValue
        Dim itemValue As ValueBase

        'at this point settings contains the field ValueType with the value of the variable type.
        Select Case CStr(settings.ItemValue("ValueType"))

            Case "IntegerValue"
                itemValue = New IntegerRangeValue
                ' The max, min and defaultValue entries are converted with CInt, so text that is
                ' not a number throws a cast error instead of reaching Case Else.
                DirectCast(itemValue, IntegerRangeValue).Max = CInt(settings.ItemValue("max"))
                DirectCast(itemValue, IntegerRangeValue).Min = CInt(settings.ItemValue("min"))
                DirectCast(itemValue, IntegerRangeValue).Value = CInt(settings.ItemValue("defaultValue"))

            Case "BooleanValue"
                booleanValue = New BooleanValue
                ' The match ignores case, so "true" or "True" gives True, while any other text,
                ' such as "1" or "yes", gives False.
                If String.Compare(CStr(settings.ItemValue("defaultValue")), "TRUE", True) = 0 Then
                    booleanValue.Value = True
                Else
                    booleanValue.Value = False
                End If
                itemValue = booleanValue

            Case "StringValue"
                itemValue = New StringValue
                DirectCast(itemValue, StringValue).Value = CStr(settings.ItemValue("defaultValue"))

            Case "SelectionValues"
                Dim selectionValues As New KeyValueList
                Dim i As Integer
                ' Entries are numbered from 1, so a count of 2 reads SelectionValue1 and
                ' SelectionValue2, each stored with its own text as the key; a count of 0 leaves
                ' the list empty.
                For i = 1 To CInt(settings.ItemValue("NrOfSelectionValues"))
                    selectionValues.Add(CStr(settings.ItemValue("SelectionValue" & CType(i, String))), settings.ItemValue("SelectionValue" & CType(i, String)))
                Next
                itemValue = New StaticSetValue(selectionValues)
                DirectCast(itemValue, StaticSetValue).Value = CStr(settings.ItemValue("defaultValue"))

            Case "FloatValue"
                itemValue = New FloatRangeValue
                DirectCast(itemValue, FloatRangeValue).Max = CDbl(settings.ItemValue("max"))
                DirectCast(itemValue, FloatRangeValue).Min = CDbl(settings.ItemValue("min"))
                DirectCast(itemValue, FloatRangeValue).Value = CDbl(settings.ItemValue("defaultValue"))
            Case Else
                ' Because every other case assigns itemValue, the Return below never sees it
                ' unset.
                Throw New ModelException("Invalid value type for the baseSettings.")

        End Select

        Return itemValue

    End Function

    ''' <summary>
    ''' Suppresses code analysis rule CA1812, which flags classes that are never instantiated.
    ''' </summary>
    <SuppressMessage("Microsoft.Performance", "CA1812")> _
    Protected Sub New()
    End Sub

End Class
