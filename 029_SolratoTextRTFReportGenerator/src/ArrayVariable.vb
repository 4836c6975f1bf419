' Holds a named, sparse array of Tokens keyed by comma-joined index strings such as "2,3",
' tracking the number of dimensions and each dimension's lower and upper bound. The dimension
' count is fixed by the first value written or the first index read after creation or Clear, and
' later indexes only widen the bounds. GetArrayValueFunction serves name(i,j) in expressions.
' While EvaluatingAssignmentTarget is set, it records the target index in LastUsedIndexString
' instead of reading a value. Missing elements read as N/A tokens labelled name(index).
Imports Solrato.Math.ExpressionEvaluator

Class ArrayVariable
    Implements IEnumerable

    Private _name As String
    Private _lastUsedIndexString As String = ""
    ''' <summary>
    ''' When set, GetArrayValueFunction records the index and bounds instead of reading a value.
    ''' </summary>
    Private _evaluatingAssignmentTarget As Boolean = False
    '
    '	Dimension
    '
    Private _numberOfDimensions As Integer = 0
    Private _lowerBound() As Integer
    Private _upperBound() As Integer

    ''' <summary>
    ''' Keys are index strings such as "1,4", and values are Tokens.
    ''' </summary>
    Private _arrayValuesHashtable As New Hashtable

    Public ReadOnly Property Name() As String
        Get
            Return _name

        End Get
    End Property

    Public Property EvaluatingAssignmentTarget() As Boolean
        Get
            Return _evaluatingAssignmentTarget
        End Get
        Set(ByVal value As Boolean)
            _evaluatingAssignmentTarget = value
        End Set
    End Property

    '
    '	Keeps the last index string, used after assignment
    '
    Public ReadOnly Property LastUsedIndexString() As String
        Get
            Return _lastUsedIndexString
        End Get
    End Property

    Default Public Property Value(ByVal indexString As String) As Token
        Get
            If _arrayValuesHashtable.ContainsKey(indexString) Then
                ' A clone of the stored token is returned, not the stored token itself.
                Return CType(_arrayValuesHashtable(indexString), Token).Clone
            End If

            '
            '	Return an NA
            '
            Dim buffer As New System.Text.StringBuilder(_name)
            buffer.Append("(")
            buffer.Append(indexString)
            buffer.Append(")")
            Return Token.CreateNA(buffer.ToString)
        End Get
        Set(ByVal value As Token)
            '
            '	Create indexers, find dimensions
            '
            Dim firstValue As Boolean = False

            ' Each comma-separated part is one dimension and is converted to Integer for the
            ' bounds. The key is stored exactly as given.
            Dim indexValues() As String = indexString.Split(",")

            If _numberOfDimensions = 0 Then
                _numberOfDimensions = indexValues.Length
                ReDim _lowerBound(_numberOfDimensions - 1)
                ReDim _upperBound(_numberOfDimensions - 1)
                firstValue = True
            End If

            Dim i, index As Integer
            For i = 0 To indexValues.Length - 1
                index = indexValues(i)
                If firstValue Then
                    _lowerBound(i) = index
                    _upperBound(i) = index
                Else
                    _lowerBound(i) = System.Math.Min(_lowerBound(i), index)
                    _upperBound(i) = System.Math.Max(_upperBound(i), index)
                End If
            Next


            _arrayValuesHashtable(indexString) = value
        End Set
    End Property

    Public ReadOnly Property NumberOfDimensions() As Integer
        Get
            Return _numberOfDimensions
        End Get
    End Property

    Public Sub New(ByVal name As String)
        _name = name
    End Sub

    '
    '	We use the standard function interface below since we need the caller to calculate
    '	the index values from the parameters
    '
    Public Function GetArrayValueFunction(ByVal caller As ExpressionEvaluator, ByVal parameterArray As TokenArray) As Token
        '
        '	Handle how many dimension
        '
        Dim firstPass As Boolean = False
        ' The first call on an empty array fixes the dimension count from the argument count.
        ' After that, the argument count must match it or the call throws.
        If _numberOfDimensions = 0 Then
            _numberOfDimensions = parameterArray.Count
            ReDim _lowerBound(_numberOfDimensions - 1)
            ReDim _upperBound(_numberOfDimensions - 1)
            firstPass = True
        Else
            If _numberOfDimensions < parameterArray.Count Then
                Throw New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.TooManyParameters)
            End If

            If _numberOfDimensions > parameterArray.Count Then
                Throw New ExpressionEvaluatorException(ExpressionEvaluatorExceptionType.TooFewParameters)
            End If
        End If

        ' Each index is converted to Integer, so a fractional index is rounded: (1, 2.6) gives the
        ' key "1,3".
        Dim index(parameterArray.Count - 1) As Integer
        Dim i As Integer
        Dim indexString() As String
        ReDim indexString(parameterArray.Count - 1)

        For Each t As Token In parameterArray
            index(i) = t.GetNumber(caller.NumberFormat)
            indexString(i) = index(i).ToString
            i += 1
        Next

        Dim indexKey As String = String.Join(",", indexString)

        ' For an assignment target, only the bounds and key are recorded and a 0 placeholder is
        ' returned; no value is stored here.
        If _evaluatingAssignmentTarget Then

            For i = 0 To parameterArray.Count - 1
                If firstPass Then
                    _lowerBound(i) = index(i)
                    _upperBound(i) = index(i)
                Else
                    _lowerBound(i) = System.Math.Min(_lowerBound(i), index(i))
                    _upperBound(i) = System.Math.Max(_upperBound(i), index(i))
                End If
            Next
            _lastUsedIndexString = indexKey
            Return New Token(0.0)
        Else
            If _arrayValuesHashtable.ContainsKey(indexKey) Then
                Return CType(_arrayValuesHashtable(indexKey), Token).Clone
            End If

            Dim sb As New System.Text.StringBuilder(_name)
            sb.Append("("c)
            sb.Append(indexKey)
            sb.Append(")"c)
            Return Token.CreateNA(sb.ToString)
        End If

    End Function

    Public Function GetAllValues() As ICollection

        Return _arrayValuesHashtable.Values

    End Function

    ''' <summary>
    ''' Orders index strings numerically dimension by dimension, so keys "2", "10" and "9" sort as
    ''' 2, 9, 10 rather than as text. It walks the dimensions of x, so both keys are expected to
    ''' have the same count.
    ''' </summary>
    Private Class IndexStringSorter
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

            Dim comp As Integer
            Dim indexX() As String = CType(x, String).Split(",")
            Dim indexY() As String = CType(y, String).Split(",")
            '
            '	Compare all dimensions, return as soon as indexes are different
            '
            For i As Integer = 0 To indexX.GetUpperBound(0)
                comp = CInt(indexX(i)) - CInt(indexY(i))
                If comp <> 0 Then Return comp
            Next
            Return 0
        End Function
    End Class

    Public Function GetAllValuesInSortedOrder() As ICollection
        ' Sorting the keys and then fetching each value gives the values in index order. These are
        ' the stored tokens, not clones.
        Dim al As New ArrayList(_arrayValuesHashtable.Keys)
        al.Sort(New IndexStringSorter)
        Dim res As New ArrayList
        Dim key As String
        For Each key In al
            res.Add(_arrayValuesHashtable(key))
        Next

        Return res
    End Function

    Public Function Count() As Integer
        Return _arrayValuesHashtable.Count
    End Function

    Public Sub Clear()
        _arrayValuesHashtable.Clear()
        ' Resetting the dimension count lets the next write or read fix a new shape and restart
        ' the bounds.
        _numberOfDimensions = 0
    End Sub

    Public Function Clone() As ArrayVariable
        ' MemberwiseClone copies fields only, so the copy shares the value table and bound arrays
        ' with this instance.
        Return MyBase.MemberwiseClone
    End Function

    Public Function IsValueAvailable(ByVal indexString As String) As Boolean
        Return _arrayValuesHashtable.ContainsKey(indexString)
    End Function

    '
    '	Works like VB function lbound
    '
    Public Function LowerBound(ByVal dimension As Integer) As Integer
        Return _lowerBound(dimension)
    End Function

    '
    '	Works like VB function ubound
    '
    Public Function UpperBound(ByVal dimension As Integer) As Integer
        Return _upperBound(dimension)
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' Yields DictionaryEntry items with the index string as Key and the Token as Value, in
        ' hashtable order.
        Return _arrayValuesHashtable.GetEnumerator
    End Function

End Class
