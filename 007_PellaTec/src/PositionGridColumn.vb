' Column descriptor for the position grid, built on ColumnBase from a data set column index and
' optionally a grid cell, that also records matching assay step indexes and a command name.
Imports System.Collections.ObjectModel

Public Class PositionGridColumn
    Inherits ColumnBase

    Public Sub New(dataSetColumnIndex As Integer)
        MyBase.New(dataSetColumnIndex)
    End Sub

    Public Sub New(dataSetColumnIndex As Integer, cell As DataGridViewCell)
        MyBase.New(dataSetColumnIndex, cell)
    End Sub

    Public Property MatchingAssayStepIndexes As Collection(Of Integer)
        Get
            Return _assayStepIndexes
        End Get
        Set(value As Collection(Of Integer))
            _assayStepIndexes = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty collection, so readers get no Nothing unless a caller assigns one.
    ''' </summary>
    Private _assayStepIndexes As New Collection(Of Integer)

    Public Property CommandName As String
        Get
            Return _commandName
        End Get
        Set(value As String)
            _commandName = value
        End Set
    End Property
    Private _commandName As String
End Class
