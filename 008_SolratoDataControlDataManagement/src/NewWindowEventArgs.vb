Imports System

''' <summary>
''' NewWindowEventArgs class.
''' </summary>
Public Class NewWindowEventArgs
    Inherits EventArgs

#Region " Private Variable Area "

    ''' <summary>
    ''' This holds the created window. It is set once by the constructor and has no setter.
    ''' </summary>
    Private _window As WindowItem

#End Region

#Region " Public Method Area "

    ''' <summary>
    ''' Constructor of the window arguments when it was created.
    ''' </summary>
    ''' <param name="window">The window that was created.</param>
    Public Sub New(ByVal window As WindowItem)
        MyBase.New()
        _window = window
    End Sub

    ''' <summary>
    ''' Returns the Control window.
    ''' </summary>
    Public ReadOnly Property Window() As WindowItem
        Get
            Return _window
        End Get
    End Property

#End Region

End Class
