Option Explicit On
Option Strict Off

Imports Solrato.Math.ExpressionEvaluator

''' <summary>The purpose of this class is to store a collection of VariableValues</summary>
''' See also: VariableValue, VariableValues
''' <example>
'''    'Imports the needed references
'''    Imports Solrato.Text.RTFReportGenerator
''' 
'''    dim myVariableValues as VariableValues=anRTFReport.VariableValues
'''    'Add a formatted variable
'''   myVariableValues.AddOrReplace("Max RU", New NumberToken(20.04598))
''' 
'''    Print " Variable equals " & myVariableValues("Max RU").Value
''' <br/>
''' Example that shows how to loop through all the variables
''' 
'''    Dim myEnumerator As IEnumerator
''' 
'''    myEnumerator = myVariableValues.GetEnumerator()
''' 
'''    Dim myVariable As VariableValue
'''    While ( myEnumerator.MoveNext() )
'''       myVariable = CType(myEnumerator.Current, VariableValue)
'''       If (myVariable.UseFixedFont) 
''' 	        Print "Variable " & myVariable.Name & " isset {\f1 " & myVariable.Value & "}"
'''       Else
''' 	        Print "Variable " & myVariable.Name & " is set to " & myVariable.Value & "} "
'''       End If
'''    End While
''' </example>

Public Class VariableValues
    Implements IEnumerable

    ''' <summary>
    ''' Applies only to values added after it is set. Stored entries keep the text they were
    ''' formatted with.
    ''' </summary>
    Private _currentVariableFormat As VariableFormat
    ''' <summary>
    ''' Keys match case-insensitively under the invariant culture, so "Max RU" and "max ru" are
    ''' one entry. Enumeration order comes from VariableValue.CompareTo instead.
    ''' </summary>
    Private _formattedVariables As New Hashtable(CaseInsensitiveHashCodeProvider.DefaultInvariant, _
       CaseInsensitiveComparer.DefaultInvariant)
    Private _expressionEvaluator As ExpressionEvaluator

    '-------------------------------------------------------------------
    ' Properties
    '-------------------------------------------------------------------

    Public Default Property Item(ByVal Name As String) As VariableValue
        Get
            ' Get the variable value.
            Return CType(_formattedVariables(Name), VariableValue)
        End Get
        Set(ByVal Value As VariableValue)
            ' Set the entry in the variable
            _formattedVariables(Name) = Value
        End Set
    End Property

    ''' <summary>
    ''' The integer is looked up as a hashtable key, not as a position in the sorted enumeration
    ''' order.
    ''' </summary>
    Public Default Property Item(ByVal index As Integer) As VariableValue
        Get
            ' Get the variable value.
            Return CType(_formattedVariables(index), VariableValue)
        End Get
        Set(ByVal Value As VariableValue)
            ' Set the entry in the variable
            _formattedVariables(index) = Value
        End Set
    End Property

    Friend Property CurrentVariableFormat() As VariableFormat
        Get
            Return _currentVariableFormat
        End Get
        Set(ByVal Value As VariableFormat)
            _currentVariableFormat = Value
        End Set
    End Property

    '-------------------------------------------------------------------
    ' Constructor
    '-------------------------------------------------------------------
    Friend Sub New(ByVal useByExpressionEvaluator As ExpressionEvaluator)
        _expressionEvaluator = useByExpressionEvaluator
        ' A new collection starts with the "b" format. Clear restores the same one.
        _currentVariableFormat = New VariableFormat("b")
    End Sub

    '-------------------------------------------------------------------
    ' Methods
    '-------------------------------------------------------------------

    ''' <summary>Removes all variables from list</summary>
    ''' <example>
    ''' <pre>
    '''    myVariableValues.Clear()
    ''' </pre>
    ''' </example>
    Public Sub Clear()
        Me._formattedVariables.Clear()
        ' Resetting the format makes a cleared collection format values exactly like a new
        ' one.
        _currentVariableFormat = New VariableFormat("b")
    End Sub

    ''' <summary>Gets a value indicating whether a variable name is present or not in the list</summary>
    ''' <example>
    ''' <pre>
    '''    if not myVariableValues.Contains("Answer") then
    '''      myVariableValues.AddOrReplace("Answer",new StringToken("3"))
    '''    end if
    ''' </pre>
    ''' </example>
    ''' <returns>A Boolean value</returns>
    Public Function Contains(ByVal name As String) As Boolean
        ' The match ignores case, through the table's comparer.
        Return Me._formattedVariables.ContainsKey(name)
    End Function

    '-------------------------------------------------------------------
    ' IEnumerable Interface Implementation
    ' This lets "foreach" enumerate over our collection of VariableValue objects
    '-------------------------------------------------------------------

    'A VariableValues es una colección IENumerator que devuelve un objeto VariableValue sobre los que hacer un
    'GetEnumerator (For each nextItem as VariableValue in myVariableValues) por ejemplo.


    '-------------------------------------------------------------------
    ' Friend Methods
    '-------------------------------------------------------------------
    Friend Sub AddOrReplace(ByVal name As String, ByVal value As Token)
        ' Add or replace an entry in the variable table.
        Dim useFixedFont As Boolean
        ' The value is formatted once, here, using the evaluator's number format and the
        ' culture current at this call. Later format or culture changes never reformat it.
        Dim stringVariableValue As String = _currentVariableFormat.Format(value, _
            _expressionEvaluator.NumberFormat, _
            System.Globalization.NumberFormatInfo.CurrentInfo, useFixedFont)
        ' An existing entry whose key differs only in case is replaced. The stored Name takes
        ' the new spelling.
        _formattedVariables(name) = New VariableValue(name, stringVariableValue, useFixedFont)
    End Sub

    Friend Sub Rename(ByVal fromName As String, ByVal toName As String)
        ' This comparison is case-sensitive, so a rename that changes only case carries on and
        ' updates the stored spelling.
        If fromName = toName Then
            Return
        End If
        ' Rename an entry in the variable table.
        Dim value As VariableValue = CType(_formattedVariables(fromName), VariableValue)
        ' Removing first keeps a single entry when toName differs from fromName only in case.
        ' An existing toName entry is overwritten.
        _formattedVariables.Remove(fromName)
        value.Rename(toName)
        _formattedVariables(toName) = value
    End Sub

    ''' <summary>Removes the variable from the list</summary>
    ''' <example>
    ''' <pre>
    '''    ' Remove a variable if present
    '''    if myVariableValues.Contains("Answer") then
    '''      myVariableValues.Remove("Answer")
    '''    end if
    ''' </pre>
    ''' </example>
    Friend Sub Remove(ByVal name As String)
        ' Remove variable.
        _formattedVariables.Remove(name)
    End Sub

    ''' <summary>
    ''' Returns a sorted snapshot, so adding or removing variables during a For Each loop does
    ''' not affect the loop.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        Dim tmp As ArrayList = New ArrayList(_formattedVariables.Values)
        tmp.Sort()
        Return tmp.GetEnumerator()
    End Function
End Class
