Imports System.Xml
Imports System.Text
Imports Solrato.MethodRun.Util

''' <summary>
''' 
''' Detection object is a wrapper to hold data classifer information.
''' 
''' </summary>
Friend Class Detection

#Region "Constant Declarations"
    ''' <summary>
    ''' Name of the one element that wraps all classifiers. Save writes it and Load requires it,
    ''' so renaming it stops files written under the old name from loading.
    ''' </summary>
    Private Const _DETECTION_SETTINGS_ELEMENT_NAME As String = "detectionSettings"
#End Region

#Region "Member Declarations"
    ''' <summary>
    ''' Save and Load both walk this list in its own order, and each classifier writes and reads
    ''' its own content. Load fills only the entries already here, so they must be added before
    ''' Load runs.
    ''' </summary>
    Private _detectionList As New KeyValueList
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised only by UpdateDetectionSettings. Adding a setting does not raise it.
    ''' </summary>
    Friend Event DetectionUpdated()
#End Region

#Region "Constructors"
#End Region

#Region "Properties"
#End Region

#Region "Methods"

    ''' <summary>
    ''' 
    ''' AddDetectionSetting adds a detection setting.
    ''' 
    ''' </summary>
    ''' <param name="key">Key of the item.</param>
    ''' <param name="fieldItem">DataClassifierBase.</param>
    ''' <returns>Error code.</returns>
    Friend Function AddDetectionSetting(ByVal key As String, _
                                        ByVal fieldItem As DataClassifierBase) As Integer
        Return _detectionList.Add(key, fieldItem)
    End Function

    ''' <summary>
    ''' 
    ''' GetDetectionSetting returns the specified detection value.
    ''' 
    ''' </summary>
    ''' <param name="key">Key of the item.</param>
    ''' <returns>DataClassifierBase.</returns>
    Friend Function GetDetectionSetting(ByVal key As String) As DataClassifierBase
        Return CType(_detectionList.ItemValue(key), DataClassifierBase)
    End Function

    ''' <summary>
    ''' 
    ''' UpdateDetectionSettings updates the detection settings by replacing the old one with a
    ''' new one.
    '''
    ''' </summary>
    ''' <param name="key">Key of the item.</param>
    ''' <param name="fieldItem">DataClassifierBase.</param>
    Friend Sub UpdateDetectionSettings(ByVal key As String, ByVal fieldItem As DataClassifierBase)
        ' The value is replaced before the event fires, so handlers read the new classifier.
        _detectionList.ItemValue(key) = fieldItem

        RaiseEvent DetectionUpdated()
    End Sub

    ''' <summary>
    ''' 
    ''' Save saves the detection settings to xml.
    ''' 
    ''' </summary>
    ''' <param name="method">Xml document.</param>
    ''' <param name="node">Xml node.</param>
    Friend Sub Save(ByVal method As XmlDocument, ByVal node As XmlNode)
        Dim elementNode As XmlElement
        Dim parentNode As XmlNode
        Dim entry As DictionaryEntry
        Dim dc As DataClassifierBase

        ' Every classifier is written as a child of this single new element, not directly
        ' under node.
        elementNode = method.CreateElement(_DETECTION_SETTINGS_ELEMENT_NAME)
        node.AppendChild(elementNode)
        parentNode = elementNode

        For Each entry In _detectionList
            dc = CType(entry.Value, DataClassifierBase)
            dc.Save(method, parentNode)
        Next

    End Sub

    ''' <summary>
    ''' 
    ''' Load loads the detection settings from xml.
    ''' 
    ''' </summary>
    ''' <param name="node">Xml node.</param>
    ''' <param name="version">Version.</param>
    Friend Sub Load(ByVal node As XmlNode, ByVal version As String)
        Dim entry As DictionaryEntry
        Dim dc As DataClassifierBase
        Dim s As XmlNode

        ' A missing section throws before any classifier is touched, so none is left half
        ' loaded.
        s = node.SelectSingleNode(_DETECTION_SETTINGS_ELEMENT_NAME)
        If s Is Nothing Then
            Throw New ModelException("Section for data classifier objects missing (detectionSettings.")
        End If

        ' Each classifier gets the whole section node and must find its own content within it.
        For Each entry In _detectionList
            dc = CType(entry.Value, DataClassifierBase)
            dc.Load(s, version)
        Next

    End Sub

    Friend Shared Function Verify(ByVal message As StringBuilder) As Boolean

        Return True

    End Function

#End Region

End Class

''' <summary>
''' 
''' DetectionAdapter allows access to the detection settings.
''' 
''' </summary>
Public Class DetectionAdapter

#Region "Constant Declarations"
#End Region

#Region "Member Declarations"
    ''' <summary>
    ''' WithEvents lets the handler below forward DetectionUpdated.
    ''' </summary>
    Private WithEvents _detection As Detection
#End Region

#Region "Events"
    Public Event DetectionChanged()
#End Region

#Region "Constructors"

    ''' <summary>
    ''' The adapter keeps the given Detection itself, so changes made through it are seen by
    ''' every other holder of that object.
    ''' </summary>
    Friend Sub New(ByVal detectionItem As Detection)
        _detection = detectionItem
    End Sub

#End Region

#Region "Properties"
#End Region

#Region "Methods"

    ''' <summary>
    ''' 
    ''' AddDetectionValue adds a detection value.
    ''' 
    ''' </summary>
    ''' <param name="key">Key of the item.</param>
    ''' <param name="fieldItem">DataClassifierBase.</param>
    ''' <returns>Error code.</returns>
    Public Function AddDetectionValue(ByVal key As String, _
                                   ByVal fieldItem As DataClassifierBase) As Integer
        Return _detection.AddDetectionSetting(key, fieldItem)
    End Function

    ''' <summary>
    ''' 
    ''' GetDetectionValue returns the specified detection value.
    ''' 
    ''' </summary>
    ''' <param name="key">Key.</param>
    ''' <returns>DataClassifierBase.</returns>
    Public Function GetDetectionValue(ByVal key As String) As DataClassifierBase
        Return _detection.GetDetectionSetting(key)
    End Function

    ''' <summary>
    ''' 
    ''' UpdateDetectionValue replaces a detection item.
    ''' 
    ''' </summary>
    ''' <param name="key">Key.</param>
    ''' <param name="fielditem">DataClassifierBase.</param>
    Public Sub UpdateDetectionValue(ByVal key As String, ByVal fielditem As DataClassifierBase)
        _detection.UpdateDetectionSettings(key, fielditem)
    End Sub

    ''' <summary>
    ''' Detection is Friend, so code outside the assembly cannot subscribe to it. This public
    ''' event passes the update on.
    ''' </summary>
    Private Sub _detection_DetectionUpdated() Handles _detection.DetectionUpdated
        RaiseEvent DetectionChanged()
    End Sub

#End Region

End Class
