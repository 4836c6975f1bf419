' Read-only record that pairs a command's name with the name of the class implementing it; only
' code in the same assembly can create one.
Imports System

Public Class AvailableCommandInformation

#Region " Public Methods "

#Region "Public Properties"
    Private _commandName As String

    Public ReadOnly Property CommandName() As String
        Get
            Return _commandName
        End Get
    End Property


    Private _commandClassName As String

    Public ReadOnly Property CommandClassName() As String
        Get
            Return _commandClassName
        End Get
    End Property


#End Region

#End Region

#Region " Friend Methods "
    ''' <summary>
    ''' Stores both values as given, with no checks.
    ''' </summary>
    Friend Sub New(ByVal name As String, ByVal className As String)
        _commandName = name
        _commandClassName = className
    End Sub


#End Region

End Class
