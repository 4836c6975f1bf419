' Read-only description of a command, fixed at construction by code in this assembly and exposed
' through getters only.
Imports System.Collections.Specialized

Public Class CommandInformation
#Region " Private Members "
    Private _commandId As String
    Private _commandName As String
    Private _guiName As String
    Private _subSet As String
    Private _depth As Integer
    ''' <summary>
    ''' Detail lines; this can be Nothing if the caller passed Nothing, since the constructor stores
    ''' the value unchecked.
    ''' </summary>
    Private _details As StringCollection
    Private _summary As String
#End Region

#Region " Public Methods "

#Region " Public Properties "
    Public ReadOnly Property CommandId() As String
        Get
            Return _commandId
        End Get
    End Property

    Public ReadOnly Property CommandName() As String
        Get
            Return _commandName
        End Get
    End Property

    Public ReadOnly Property SubSet() As String
        Get
            Return _subSet
        End Get
    End Property

    Public ReadOnly Property Depth() As Integer
        Get
            Return _depth
        End Get
    End Property

    Public ReadOnly Property GuiName() As String
        Get
            Return _guiName
        End Get
    End Property

    Public ReadOnly Property Summary() As String
        Get
            Return _summary
        End Get
    End Property

    Public ReadOnly Property Details() As StringCollection
        Get
            Return _details
        End Get
    End Property
#End Region


#End Region

#Region " Friend Methods "
    ''' <summary>
    ''' visibleName is exposed as GuiName, subSetValue as SubSet and depthValue as Depth. Details
    ''' holds the same StringCollection the caller passed, so later changes to that collection show
    ''' through this object.
    ''' </summary>
    Friend Sub New(ByVal id As String, ByVal name As String, ByVal subSetValue As String, ByVal depthValue As Integer, ByVal visibleName As String, ByVal summary As String, ByVal details As StringCollection)
        _commandId = id
        _commandName = name
        _subSet = subSetValue
        _depth = depthValue
        _guiName = visibleName
        _details = details
        _summary = summary
    End Sub
#End Region
End Class
