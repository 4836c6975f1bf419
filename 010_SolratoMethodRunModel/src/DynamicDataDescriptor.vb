''' <summary>
''' Holds the fixed description of one item of dynamic data: who owns it, its name, how it varies,
''' its scope, its data type, keyword generation, grouping, dependency and whether it is mandatory.
''' Every value is set once in the constructor and exposed only through read-only properties, so a
''' descriptor cannot change after it is built. FieldData and FieldDataContainer read it to name,
''' group and filter fields.
''' </summary>
Public Class DynamicDataDescriptor

    ''' <summary>
    ''' Owner identity. FieldDataContainer.GetCommandName matches OwnerId against a command id to
    ''' find the owner's display text.
    ''' </summary>
    Private _ownerType As DynamicDataOwnerType
    Private _ownerId As String

    Private _name As String

    Private _varies As DynamicDataVaries

    Private _scope As DynamicDataScope

    Private _typeOfData As DynamicDataType

    Private _solutionType As SolutionType

    Private _generatesKeywords As Boolean
    Private _keywordPattern As String

    ''' <summary>
    ''' The group id and the group name go together. FieldDataContainer collects the distinct
    ''' GroupId values and looks up GroupName by id. FieldData writes GroupName to xml.
    ''' </summary>
    Private _groupId As Integer
    Private _groupName As String

    ''' <summary>
    ''' FieldDataContainer.CreateFieldList(commandId, dependsOn) compares this value with the
    ''' caller's value to pick out dependent fields.
    ''' </summary>
    Private _dependsOn As String

    ''' <summary>
    ''' FieldData turns this flag into the undefined-value allowance of its value object: a
    ''' mandatory field allows no undefined value.
    ''' </summary>
    Private _mandatory As Boolean


    Public ReadOnly Property OwnerType() As DynamicDataOwnerType
        Get
            Return _ownerType
        End Get
    End Property

    Public ReadOnly Property OwnerId() As String
        Get
            Return _ownerId
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Varies() As DynamicDataVaries
        Get
            Return _varies
        End Get
    End Property

    Public ReadOnly Property Scope() As DynamicDataScope
        Get
            Return _scope
        End Get
    End Property

    Public ReadOnly Property TypeOfData() As DynamicDataType
        Get
            Return _typeOfData
        End Get
    End Property

    Public ReadOnly Property Solution() As SolutionType
        Get
            Return _solutionType
        End Get
    End Property

    Public ReadOnly Property GeneratesKeywords() As Boolean
        Get
            Return _generatesKeywords
        End Get
    End Property

    Public ReadOnly Property KeywordPattern() As String
        Get
            Return _keywordPattern
        End Get
    End Property

    Public ReadOnly Property GroupId() As Integer
        Get
            Return _groupId
        End Get
    End Property


    Public ReadOnly Property GroupName() As String
        Get
            Return _groupName
        End Get
    End Property

    Public ReadOnly Property Mandatory() As Boolean
        Get
            Return _mandatory
        End Get
    End Property

    Public ReadOnly Property DependsOn() As String
        Get
            Return _dependsOn
        End Get
    End Property


    ''' <summary>
    ''' The parameters come in a different order from the fields, with the owner id before the owner
    ''' type. The solution parameter defaults to SolutionType.NotASolution when it is omitted.
    ''' </summary>
    Public Sub New(ByVal ownerId As String, _
        ByVal ownerType As DynamicDataOwnerType, _
        ByVal name As String, _
        ByVal varies As DynamicDataVaries, _
        ByVal scope As DynamicDataScope, _
        ByVal typeOfData As DynamicDataType, _
        ByVal generatesKeywords As Boolean, _
        ByVal keywordPattern As String, _
        ByVal groupdId As Integer, _
        ByVal groupName As String, _
        ByVal mandatory As Boolean, _
        ByVal dependsOn As String, _
        Optional ByVal solution As SolutionType = SolutionType.NotASolution)

        _ownerType = ownerType
        _ownerId = ownerId
        _name = name
        _varies = varies
        _scope = scope
        _typeOfData = typeOfData

        _generatesKeywords = generatesKeywords
        _keywordPattern = keywordPattern

        _groupId = groupdId
        _groupName = groupName
        _mandatory = mandatory
        _dependsOn = dependsOn
        _solutionType = solution
    End Sub

End Class
