Imports System

''' <summary>
''' NewReportPointEventArgs class.
''' </summary>
Public Class NewReportPointEventArgs
    Inherits EventArgs

#Region " Private Variable Area "

    ''' <summary>
    ''' This is set once by the Friend constructor. Handlers receive the created report point
    ''' and cannot replace it.
    ''' </summary>
    Private _reportPoint As ReportPointItem

#End Region

#Region " Package Level Method Area "

    ''' <summary>
    ''' Constructor of the report point arguments when it was created.
    ''' </summary>
    ''' <param name="reportPoint">The report point that was created.</param>
    Friend Sub New(ByVal reportPoint As ReportPointItem)
        MyBase.New()
        _reportPoint = reportPoint
    End Sub

#End Region

#Region " Public Method Area "

    ''' <summary>
    ''' Returns the Control report point.
    ''' </summary>
    Public ReadOnly Property ReportPoint() As ReportPointItem
        Get
            Return _reportPoint
        End Get
    End Property

#End Region

End Class
