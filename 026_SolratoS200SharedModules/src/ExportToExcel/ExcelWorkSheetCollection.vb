' Keeps the workbook's ExcelWorkSheet objects by name, built on NameObjectCollectionBase. Adding
' and removing are Friend, so only this assembly changes the contents, while lookups by key or by
' index are public. A failed lookup, a duplicate add or a bad removal throws
' InvalidArgumentException, with a type naming the cause, instead of returning Nothing.
Imports System
Imports System.Collections.Specialized
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Bdata2
Imports AxBchartLib
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.XlsIO
Imports Solrato.ExceptionManagement
Imports Solrato.AssertionManagement
Imports Solrato.Exceptions
Namespace ExportToExcel
Public Class ExcelWorkSheetCollection

    Inherits NameObjectCollectionBase

#Region "Constructors"

    Friend Sub New()
        'nothing
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Values and Keys return arrays taken at the time of the call.
    ''' </summary>
    Friend ReadOnly Property Values() As Object()
        Get
            Return BaseGetAllValues()
        End Get
    End Property

    Friend ReadOnly Property Keys() As String()
        Get
            Return BaseGetAllKeys()
        End Get
    End Property

#End Region

#Region "Functions"

    Public Function ContainsKey(ByVal key As String) As Boolean
        ' A key counts as present only when its stored value is not Nothing. A Nothing key throws
        ' NullReferenceException at ToString.
        Return (BaseGet(key.ToString()) IsNot Nothing)
    End Function

    Public Function Item(ByVal key As String) As Object
        If ContainsKey(key) Then
            Return BaseGet(key.ToString())
        Else
            Throw New InvalidArgumentException( _
                InvalidArgumentExceptionType.KeyNotFound)
        End If
    End Function

    ''' <summary>
    ''' Valid indexes run from 0 to Count - 1; any other index throws IndexOutOfRange.
    ''' </summary>
    Public Function Item(ByVal index As Integer) As Object
        If index < Count AndAlso _
            index >= 0 Then

            Return BaseGet(index)
        Else
            Throw New InvalidArgumentException( _
                InvalidArgumentExceptionType.IndexOutOfRange)
        End If
    End Function

    ''' <summary>
    ''' Duplicate keys are refused, so each name maps to one sheet.
    ''' </summary>
    Friend Sub Add(ByVal key As String, ByVal item As ExcelWorkSheet)
        If Not ContainsKey(key) Then
            BaseAdd(key, item)
        Else
            Throw New InvalidArgumentException( _
                InvalidArgumentExceptionType.AddItemFailed)
        End If
    End Sub

    Friend Sub Remove(ByVal key As String)
        If ContainsKey(key) Then
            BaseRemove(key)
        Else
            Throw New InvalidArgumentException( _
                InvalidArgumentExceptionType.KeyNotFound)
        End If
    End Sub

    Friend Sub Remove(ByVal index As Integer)
        If index < Count AndAlso _
            index >= 0 Then

            BaseRemoveAt(index)
        Else
            Throw New InvalidArgumentException( _
                InvalidArgumentExceptionType.IndexOutOfRange)
        End If
    End Sub

    Public Overrides Function ToString() As String
        Dim sb As New StringBuilder()

        sb.Append("keys[")

        Dim i As Integer

        ' When For i = 0 To Count - 2 ends, i equals Count - 1, the last index, and the next line
        ' appends that key without a comma. With Count 3 the loop adds keys 0 and 1 and the final
        ' line adds key 2; with Count 1 the loop is skipped and i stays 0.
        If (Count > 0) Then
            For i = 0 To Count - 2
                sb.Append(MyBase.Keys(i).ToString())
                sb.Append(",")
            Next
            sb.Append(MyBase.Keys(i).ToString())
        End If

        sb.Append("]" & vbCrLf)
        sb.Append("values[")

        If (Count > 0) Then
            For i = 0 To Count - 2
                sb.Append(BaseGet(i).ToString())
                sb.Append(",")
            Next
            sb.Append(BaseGet(i).ToString())
        End If

        sb.Append("]")

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Enumerates an array copy of the values only, so changes made during a For Each are not seen.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator
        'we're just going to return the underlying values
        ' between these are various runtime keys that we don't
        ' want to expose
        Return BaseGetAllValues().GetEnumerator
    End Function

#End Region

End Class
End Namespace
