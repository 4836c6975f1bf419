Imports System.Text
Imports System.Collections.Generic

Namespace Grid
''' <summary>
''' Reads and writes row filters of the form ([key] = 'value'). A ] inside a key or a ' inside a
''' value is escaped by doubling it.
''' </summary>
Public Module GridFilterParser

    Private Const _LEFT_PARENTHESIS As Char = "("c
    Private Const _RIGHT_PARENTHESIS As Char = ")"c
    Private Const _LEFT_BRACKET As Char = "["c
    Private Const _RIGHT_BRACKET As Char = "]"c
    Private Const _APOSTROPHE As Char = "'"c

    ''' <summary>
    ''' Returns one pair for each top-level parenthesis group, in order, and skips any text outside
    ''' the groups. An empty string gives an empty array, and Nothing throws at ToCharArray.
    ''' </summary>
    Function ParseRowFilter(ByVal rowFilter As String) As KeyValuePair(Of String, String)()
        Dim parsedRowFilter As New List(Of KeyValuePair(Of String, String))

        ' Convert the filter string to a generic queued list
        Dim filterList As New Queue(Of Char)(rowFilter.ToCharArray())

        While (filterList.Count > 0)

            Dim rowFilterChar As Char = filterList.Dequeue()

            If rowFilterChar = _LEFT_PARENTHESIS Then

                ' Start parsing Filter
                ' e.g.: (POSITION = 'A1-A')
                parsedRowFilter.Add(ParseParentheses(filterList))

            End If

        End While

        ' Convert generic list to array
        Return parsedRowFilter.ToArray()

    End Function

    ''' <summary>
    ''' Example: key "A]B" and value "it's" give "([A]]B] = 'it''s')", which ParseRowFilter reads
    ''' back as the same pair.
    ''' </summary>
    Function CreateRowFilter(ByVal key As String, ByVal value As String) As String
        ' HINT: Look at the (MSDN) "DataColumn.Expression Property" on how to construct these filter strings
        Return String.Format("([{0}] = '{1}')", key.Replace("]", "]]"), value.Replace("'", "''"))
    End Function

    ''' <summary>
    ''' Consumes the queue up to and including the closing parenthesis. Text between tokens, such as
    ''' " = ", is ignored, and a missing key or value stays an empty string.
    ''' </summary>
    Private Function ParseParentheses(ByVal q As Queue(Of Char)) As KeyValuePair(Of String, String)
        Dim key As String = String.Empty
        Dim value As String = String.Empty

        While (q.Count > 0)

            Dim c As Char = q.Dequeue()

            Select Case c               ' c = current char

                Case _APOSTROPHE        ' start of a value

                    value = ParseUntil(_APOSTROPHE, q)

                Case _LEFT_BRACKET      ' start of a key

                    key = ParseUntil(_RIGHT_BRACKET, q)

                Case _RIGHT_PARENTHESIS ' end of an expression

                    ' "))" counts as an escaped parenthesis and does not end the group.
                    If CheckEnd(_RIGHT_PARENTHESIS, q) Then
                        Exit While

                    End If

            End Select
        End While

        Return New KeyValuePair(Of String, String)(key, value)

    End Function

    ''' <summary>
    ''' A doubled terminator adds one literal character. A single terminator, or the end of the
    ''' input, ends the token, and the terminator is not kept.
    ''' </summary>
    Private Function ParseUntil(ByVal right As Char, ByVal q As Queue(Of Char)) As String
        Dim sb As New StringBuilder

        While (q.Count > 0)

            Dim c As Char = q.Dequeue()

            If c = right AndAlso _
               CheckEnd(right, q) Then ' end with an end sign; when two ending signs follow-up, add only one

                Exit While

            End If

            sb.Append(c)
        End While

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Returns True when the terminator is not doubled. Otherwise it removes the second copy and
    ''' returns False, so the caller keeps one.
    ''' </summary>
    Private Function CheckEnd(ByVal right As Char, ByVal q As Queue(Of Char)) As Boolean
        ' escapes like [ABC]]]] = right, then do nothing
        If q.Count = 0 OrElse q.Peek <> right Then

            Return True

        Else

            q.Dequeue() ' escape another right
            Return False

        End If
    End Function

End Module
End Namespace
