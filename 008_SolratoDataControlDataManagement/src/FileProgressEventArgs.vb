Imports System

''' <summary>
''' FileProgressEventArgs class.
''' </summary>
Public Class FileProgressEventArgs
    Inherits EventArgs

#Region " Private Variable Area "

    ''' <summary>
    ''' Progress has no fixed range here. How to read it depends on ProgressType.
    ''' </summary>
    Private _progress As Integer
    Private _progressType As FileProgressType

#End Region

#Region " Package Level Method Area "

    ''' <summary>
    ''' Constructor of the file progress arguments.
    ''' </summary>
    ''' <param name="progress">The progress value.</param>
    ''' <param name="progressType">The kind of progress reported.</param>
    Friend Sub New(ByVal progress As Integer, ByVal progressType As FileProgressType)
        ' The constructor is Friend, so only this assembly raises progress. Handlers can read
        ' both values but cannot change either.
        MyBase.New()
        _progress = progress
        _progressType = progressType
    End Sub

#End Region

#Region " Public Method Area "

    ''' <summary>
    ''' Returns the progress value.
    ''' </summary>
    Public ReadOnly Property Progress() As Integer
        Get
            Return _progress
        End Get
    End Property

    ''' <summary>
    ''' Returns the kind of progress reported.
    ''' </summary>
    Public ReadOnly Property ProgressType() As FileProgressType
        Get
            Return _progressType
        End Get
    End Property

#End Region

End Class
