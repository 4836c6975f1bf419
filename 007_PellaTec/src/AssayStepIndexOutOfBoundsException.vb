' Describes an assay-step index rejected during import, holding the row, column, raw index text
' and allowed bounds, and turns them into a message from a resource template captioned with the
' application title.
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Keeps the offending index as text, so a non-numeric or out-of-range value can be quoted
''' unchanged.
''' </summary>
Public Class AssayStepIndexOutOfBoundsException
    Inherits S200ImportExceptionBase

    ''' <summary>
    ''' Row and column go into _rowNumber and _columnName, which this class does not declare itself.
    ''' </summary>
    Public Sub New(rowNumerWithError As Integer, columnName As String, invalidAssayStepIndex As String, minAssayStepIndexValue As Integer, maxAssayStepIndexValue As Integer)
        _rowNumber = rowNumerWithError
        _columnName = columnName
        _invalidAssayStepIndex = invalidAssayStepIndex
        _minAssayStepIndex = minAssayStepIndexValue
        _maxAssayStepIndex = maxAssayStepIndexValue
    End Sub

    Private _invalidAssayStepIndex As String

    ''' <summary>
    ''' Only the index and the bounds reach the text, and a template lacking a placeholder keeps it
    ''' unchanged.
    ''' </summary>
    Public Overrides Function GetErrorMessage() As String
        Dim message As New StringBuilder()
        ' "{index}" is filled first, then every "{range}" becomes min-max, e.g. 1 and 12 give
        ' "1-12".
        message.Append(My.Resources.ASSAY_STEP_INVALID.Replace("{index}", _invalidAssayStepIndex))
        message.Replace("{range}", (_minAssayStepIndex.ToString & "-" & _maxAssayStepIndex.ToString))
        Return message.ToString
    End Function

    Public Overrides Function GetErrorMessageCaption() As String
        ' Every instance gets the same caption, whatever the index.
        Return My.Application.Info.Title
    End Function

    Public ReadOnly Property MinAssayStepIndex As Integer
        Get
            Return _minAssayStepIndex
        End Get
    End Property
    Private _minAssayStepIndex As Integer

    Public ReadOnly Property MaxAssayStepIndex As Integer
        Get
            Return _maxAssayStepIndex
        End Get
    End Property
    Private _maxAssayStepIndex As Integer
End Class
