Option Strict On
Option Explicit On 

Imports System.Xml

''' <summary>
'''   Represents a system data 
''' </summary>
Public Class SystemData
    Inherits DataClassifierBase

#Region "Constants"

#End Region

#Region "Declaration of Variables"

#End Region

#Region "Properties"


#End Region

#Region "Methods"


    ''' <summary>
    ''' The value may be left undefined exactly when the descriptor is not mandatory. A Nothing
    ''' value object is passed to the base as is.
    ''' </summary>
    Public Sub New(ByVal dynamicDataDesc As DynamicDataDescriptor, ByVal valueObject As ValueBase)
        MyBase.New(dynamicDataDesc, valueObject)
        If valueObject IsNot Nothing Then valueObject.SetAllowUndefined(Not dynamicDataDesc.Mandatory)
    End Sub

    ''' <param name="method">XmlDocument to which current object should be saved. (out)</param>
    ''' <param name="node">XmlNode to which current object should be saved. (in/out)</param>
    ''' <remarks></remarks>
    Protected Overrides Sub SaveDescendant(ByVal method As System.Xml.XmlDocument, ByVal node As System.Xml.XmlNode)

    End Sub

    ''' <param name="node">XmlNode from which data should be read into current object (in)</param>
    ''' <remarks></remarks>
    Protected Overrides Sub LoadDescendant(ByVal node As System.Xml.XmlNode, ByVal version As String)
       'no need to do any thing
    End Sub


#End Region

#Region "Private Methods"

#End Region

#Region "Event Handlers"


#End Region

End Class
