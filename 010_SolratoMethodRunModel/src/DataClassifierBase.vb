' Base for a data item that pairs a DynamicDataDescriptor with a ValueBase value and a flag
' telling whether the item is a method variable. Its Id, formed from the descriptor's owner id and
' name, identifies the item both in the XML and in the % and $( ) references built from it. Save
' writes a dataItem element with that id, then the flag, the value and the subclass's own data.
' Load finds the matching dataItem among a node's children and reads the same parts in the same
' order.
Imports System.Xml

Public MustInherit Class DataClassifierBase

#Region "member variables"
    Private _isVariable As Boolean
    Private _dynamicDataDescriptor As DynamicDataDescriptor
    Private _value As ValueBase
#End Region

#Region "constants"
    Private Const _DATA_CLASSIFIER_OBJECT_ELEMENT_NAME As String = "dataItem"
    Private Const _DATA_CLASSIFIER_OBJECT_ID_ELEMENT_NAME As String = "id"
    Private Const _IS_VARIABLE_ELEMENT_NAME As String = "isVariable"
#End Region

#Region "events"
    ''' <summary>
    ''' Raised by each IsVariable assignment that passes the checks, including those made during
    ''' Load and those that do not change the flag.
    ''' </summary>
    Public Event VariableStateChangedEvent(ByVal sender As DataClassifierBase)
#End Region

#Region "properties"
    Public Property IsVariable() As Boolean
        Get
            Return _isVariable
        End Get
        Set(ByVal Value As Boolean)
            ' The descriptor's Varies setting fixes which way the flag may go: AlwaysVaries
            ' forbids False and MayNotVary forbids True. A rejected assignment throws before the
            ' field changes or the event fires.
            If _dynamicDataDescriptor.Varies = DynamicDataVaries.AlwaysVaries And Not Value Then
                Throw New ModelException("Field is a fixed variable and can not be changed not to be a variable.")
            ElseIf _dynamicDataDescriptor.Varies = DynamicDataVaries.MayNotVary And Value Then
                Throw New ModelException("Field is fixed not to be a variable and can not be set to be a variable.")
            End If
            _isVariable = Value
            RaiseEvent VariableStateChangedEvent(Me)
        End Set
    End Property

    Public ReadOnly Property DynamicDataDescriptor() As DynamicDataDescriptor
        Get
            Return _dynamicDataDescriptor
        End Get
    End Property

    Public Property Value() As ValueBase
        Get
            Return _value
        End Get
        Set(ByVal Value As ValueBase)
            _value = Value
        End Set
    End Property

    ReadOnly Property Id() As String
        Get
            ' Plain concatenation without a separator: owner id B1 and name Flow give B1Flow, so
            ' ParameterIdentifier is %B1Flow and VariableIdentifier is $(B1Flow).
            Return _dynamicDataDescriptor.OwnerId & _dynamicDataDescriptor.Name
        End Get
    End Property

    ReadOnly Property ParameterIdentifier() As String
        Get
            Return "%" & Id
        End Get
    End Property

    ReadOnly Property VariableIdentifier() As String
        Get
            Return "$(" & Id & ")"
        End Get
    End Property


#End Region

#Region "public methods"

#Region "constructor"
    ''' <summary>
    ''' Only subclasses construct this. The descriptor must not be Nothing, because Id and the
    ''' IsVariable setter read it.
    ''' </summary>
    Protected Sub New(ByVal _dynamicDataDesc As DynamicDataDescriptor, ByVal valueObject As ValueBase)
        _dynamicDataDescriptor = _dynamicDataDesc
        _value = valueObject
    End Sub
#End Region

#Region "save method and descendant save method"
    ''' <summary>
    ''' Appends one dataItem element under node; Value and SaveDescendant then write into that
    ''' element, so a subclass's data sits beside the value.
    ''' </summary>
    Sub Save(ByVal method As XmlDocument, ByVal node As XmlNode)

        Dim objNode, workNode As XmlElement
        'Create a new node.
        objNode = method.CreateElement(_DATA_CLASSIFIER_OBJECT_ELEMENT_NAME)
        AppendAttribute(method, objNode, _DATA_CLASSIFIER_OBJECT_ID_ELEMENT_NAME, Me.Id)
        node.AppendChild(CType(objNode, XmlNode))

        workNode = objNode

        ' Writes exactly True or False, the only two texts LoadInternal accepts.
        objNode = method.CreateElement(_IS_VARIABLE_ELEMENT_NAME)
        If IsVariable Then
            objNode.InnerText = "True"
        Else
            objNode.InnerText = "False"
        End If
        workNode.AppendChild(CType(objNode, XmlNode))

        Value.Save(method, workNode)

        SaveDescendant(method, workNode)


    End Sub

    Protected MustOverride Sub SaveDescendant(ByVal method As XmlDocument, ByVal node As XmlNode)

#End Region

#Region "Load method and descendant load method"
    Sub Load(ByVal node As XmlNode, ByVal version As String)
        Dim dataClassifierNode As xmlnode
        Dim foundNode As boolean
        foundNode = false
        ' Each child of node is expected to carry an id attribute; the first one equal to Id is
        ' loaded and the search stops.
        For Each dataClassifierNode In node.ChildNodes
            If dataClassifierNode.Attributes(_DATA_CLASSIFIER_OBJECT_ID_ELEMENT_NAME).Value.Equals(Me.Id) Then
                LoadInternal(dataClassifierNode, version)
                foundNode = true
                exit for
            End If
        Next dataClassifierNode
		' A missing section only logs a message; the item keeps its current flag and value.
		if not foundNode then
           Console.Out.Writeline("DataClassifierBase.Load: Could not find xml section for data item (may not be an error, have to investigate): " & me.id)
		end if
    End Sub

    Private Sub LoadInternal(ByVal node As XmlNode, ByVal version As String)
        Dim workNode As XmlNode
        workNode = node.SelectSingleNode(_IS_VARIABLE_ELEMENT_NAME)
        ' Assigning through the property applies the Varies checks and raises
        ' VariableStateChangedEvent during loading; any text other than True or False throws
        ' ModelException.
        If workNode.InnerText.Equals("True") Then
            Me.IsVariable = True
        ElseIf workNode.InnerText.Equals("False") Then
            Me.IsVariable = False
        Else
            Throw New ModelException("Unknown isVariable setting: " & workNode.InnerText)
        End If

        ' Value and subclass data are read from the dataItem element in the order Save wrote them.
        Value.Load(node, version)

        LoadDescendant(node, version)
    End Sub

    Protected MustOverride Sub LoadDescendant(ByVal node As XmlNode, ByVal version As String)
#End Region

#Region "Shared functions"
    Protected Shared Sub AppendAttribute(ByVal document As XmlDocument, ByVal workElement As XmlElement, _
            ByVal attributeName As String, ByVal value As String)
        Dim workAttribute As XmlAttribute
        workAttribute = document.CreateAttribute(attributeName)
        workAttribute.Value = value
        workElement.Attributes.Append(workAttribute)
    End Sub
#End Region

#End Region

End Class
