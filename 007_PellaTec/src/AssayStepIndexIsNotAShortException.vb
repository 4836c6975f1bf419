' Reports an assay step index cell whose value could not be taken as a number in the allowed
' range, keeping the row, column and lower and upper bounds. The message is a resource template
' with its range filled in, and the caption is the application title.
Imports System.Text.RegularExpressions

Public Class AssayStepIndexIsNotAShortException
    Inherits S200ImportExceptionBase

    Public Sub New(rowNumerWithError As Integer, columnName As String, minAssayStepIndexValue As Integer, maxAssayStepIndexValue As Integer)
        _rowNumber = rowNumerWithError
        _columnName = columnName
        _minAssayStepIndex = minAssayStepIndexValue
        _maxAssayStepIndex = maxAssayStepIndexValue
    End Sub

    Public Overrides Function GetErrorMessage() As String
        ' The pattern "{range}" is matched literally because it is not a valid quantifier, so
        ' bounds 1 and 20 give "1-20".
        Return Regex.Replace(My.Resources.ASSAY_STEP_NOT_NUMBER, "{range}", _
            _minAssayStepIndex.ToString & "-" & _maxAssayStepIndex.ToString)
    End Function

    Public Overrides Function GetErrorMessageCaption() As String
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
