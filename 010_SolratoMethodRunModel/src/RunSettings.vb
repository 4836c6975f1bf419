' Holds the run settings of a method: optional refresh, normalize, change all solutions and
' detection items, plus a sample import id that is always present. The constructor builds each
' optional item only when its configuration list has an "Include" entry equal to YES, ignoring
' case. The resulting use flags gate Save, Load and Verify. Save writes a runSettings element
' containing the detection output followed by a dataItems child holding the field data. Load
' expects that same nesting and throws ModelException when either element is missing. Verify
' gathers the failures of every included item into the caller's StringBuilder.
Imports System.Xml

Imports Solrato.Framework
Imports Solrato.MessageManagement

Public Class RunSettings
    Inherits BaseSettings

    ''' <summary>
    ''' Use flags are set once in the constructor and decide which items are saved, loaded and
    ''' verified.
    ''' </summary>
    Private _useRefresh As Boolean
    Private _useNormalize As Boolean
    Private _useChangeAllSolutions As Boolean
    Private _useDetection As Boolean
    Private _useSampleImportId As Boolean

    ''' <summary>
    ''' These stay Nothing when the matching use flag is False, so their value accessors must only
    ''' be used when that flag is True.
    ''' </summary>
    Private _refresh As FieldData
    Private _normalize As FieldData
    Private _changeAllSolutions As FieldData
    Private _detection As Detection
    Private _sampleImportId As FieldData

    ''' <summary>
    ''' Save writes these element names and Load looks them up; a saved document using other names
    ''' makes Load throw.
    ''' </summary>
    Private Const _RUN_SETTINGS_ELEMENT_NAME As String = "runSettings"
    Private Const _USE_REFRESH_ATTRBUTE_NAME As String = "useRefresh"
    Private Const _USE_NORMALIZE_ATTRBUTE_NAME As String = "useNormalize"
    Private Const _USE_CHANGE_ALL_SOLUTIONS_ATTRBUTE_NAME As String = "useChangeAllSolutions"
    Private Const _USE_DETECTION_ATTRBUTE_NAME As String = "useDetection"
    Private Const _RUN_SETTINGS_DATA_ELEMENT_NAME As String = "dataItems"

    ''' <summary>
    ''' Each Initialize call reads its own configuration list, and the sample import id needs none,
    ''' so the calls do not depend on each other's results.
    ''' </summary>
    Friend Sub New(ByVal config As ModelConfiguration)

        InitializeRefresh(config)
        InitializeNormalize(config)
        InitializeChangeAllSolutions(config)
        InitializeDetection(config)
        InitializeSampleImportId()
    End Sub

    ''' <summary>
    ''' Returns Nothing while the id is undefined, which it is from construction until a non-blank
    ''' value is set.
    ''' </summary>
    Public ReadOnly Property SampleImportId() As String
        Get
            ' The cast holds because InitializeSampleImportId always assigns a StringValue.
            Return DirectCast(_sampleImportId.Value, StringValue).Value

        End Get
    End Property

    ''' <summary>
    ''' Anyone can read the value, but only this assembly can write it; write-only Set properties
    ''' keep the read side public.
    ''' </summary>
    Friend WriteOnly Property SetSampleImportId() As String
        Set(ByVal Value As String)
            ' The StringValue setter trims the input and treats blank text as undefined here,
            ' because undefined is allowed: "  AB1 " is stored as "AB1", and "   " makes
            ' SampleImportId return Nothing.
            DirectCast(_sampleImportId.Value, StringValue).Value = Value

        End Set
    End Property

    Friend ReadOnly Property useRefresh() As Boolean
        Get
            Return _useRefresh
        End Get
    End Property

    Friend ReadOnly Property useNormalize() As Boolean
        Get
            Return _useNormalize
        End Get
    End Property

    Friend ReadOnly Property useChangeAllSolutions() As Boolean
        Get
            Return _useChangeAllSolutions
        End Get
    End Property

    Friend ReadOnly Property useDetection() As Boolean
        Get
            Return _useDetection
        End Get
    End Property

    Friend ReadOnly Property DetectionItem() As Detection
        Get
            Return _detection
        End Get
    End Property


    Public ReadOnly Property ChangeAllSolutions() As Boolean
        Get
            ' DirectCast assumes the inherited CreateValueType produced a BooleanValue; any other
            ' type throws InvalidCastException.
            Return DirectCast(_changeAllSolutions.Value, BooleanValue).Value
        End Get
    End Property

    Friend WriteOnly Property SetChangeAllSolutions() As Boolean
        Set(ByVal Value As Boolean)
            DirectCast(_changeAllSolutions.Value, BooleanValue).Value = Value
        End Set
    End Property

    Public ReadOnly Property Normalize() As Boolean
        Get
            Return DirectCast(_normalize.Value, BooleanValue).Value
        End Get
    End Property

    Friend WriteOnly Property SetNormalize() As Boolean
        Set(ByVal Value As Boolean)
            DirectCast(_normalize.Value, BooleanValue).Value = Value
        End Set
    End Property

    Public ReadOnly Property Refresh() As Boolean
        Get
            Return DirectCast(_refresh.Value, BooleanValue).Value
        End Get
    End Property

    Friend WriteOnly Property SetRefresh() As Boolean
        Set(ByVal Value As Boolean)
            DirectCast(_refresh.Value, BooleanValue).Value = Value
        End Set
    End Property

    ''' <summary>
    ''' The sample import id is not read from configuration and is always included, so it is always
    ''' saved, loaded and verified.
    ''' </summary>
    Private Sub InitializeSampleImportId()

        _useSampleImportId = True

        ' The descriptor marks the item as a Method-owned, internal, generic value that may not
        ' vary and is not a solution.
        Dim dynamicDataDesc As DynamicDataDescriptor = New DynamicDataDescriptor("", _
                                                                             DynamicDataOwnerType.Method, "SampleImportId", _
                                                                             DynamicDataVaries.MayNotVary, _
                                                                             DynamicDataScope.internal, _
                                                                             DynamicDataType.Generic, False, _
                                                                             "", 0, "", _
                                                                             True, Nothing, SolutionType.NotASolution)

        _sampleImportId = New FieldData(dynamicDataDesc, Nothing, "", "Sample Import Id")
        _sampleImportId.IsVariable = False
        _sampleImportId.UiText = "SampleImportId"
        _sampleImportId.Visibility = FieldDataVisibility.MethodDefinition
        ' A new StringValue starts undefined and uses the default pattern, whose {1,20} quantifier
        ' limits a defined id to 1 to 20 characters; for example, a 25-character id fails Verify
        ' as too long.
        _sampleImportId.Value = New StringValue()
        ' Allowing undefined lets an empty id pass Verify, and makes the setter treat blank input
        ' as undefined.
        _sampleImportId.Value.SetAllowUndefined(True)
    End Sub

    Private Sub InitializeRefresh(ByVal config As ModelConfiguration)
        Dim avalibleValues As Util.KeyValueList

        avalibleValues = config.runSettingsRefresh
        ' The comparison accepts "yes" or "Yes", but "Y" or any other text leaves the item out.
        If String.Compare(CType(avalibleValues.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useRefresh = True
        Else
            _useRefresh = False
            ' Leaving early keeps _refresh as Nothing; only the use flag marks the item as absent.
            Exit Sub
        End If

        Dim dynamicDataDesc As DynamicDataDescriptor = New DynamicDataDescriptor("", _
                                                                                 DynamicDataOwnerType.Method, "Refresh", _
                                                                                 DynamicDataVaries.MayNotVary, _
                                                                                 DynamicDataScope.internal, _
                                                                                 DynamicDataType.Generic, False, _
                                                                                 "", 0, "", _
                                                                                 True, Nothing, SolutionType.NotASolution)

        _refresh = New FieldData(dynamicDataDesc, Nothing, "", "Refresh")
        _refresh.IsVariable = False
        _refresh.UiText = "Refresh"
        _refresh.Visibility = FieldDataVisibility.MethodDefinition
        ' The value object is built by the inherited CreateValueType from the same configuration
        ' list that supplied the Include entry.
        _refresh.Value = CreateValueType(avalibleValues)

    End Sub

    Private Sub InitializeNormalize(ByVal config As ModelConfiguration)
        Dim avalibleValues As Util.KeyValueList

        avalibleValues = config.runSettingsNormalize
        ' Same inclusion rule as refresh, applied to the normalize list.
        If String.Compare(CType(avalibleValues.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useNormalize = True
        Else
            _useNormalize = False
            Exit Sub
        End If

        Dim dynamicDataDesc As DynamicDataDescriptor = New DynamicDataDescriptor("", _
                                                                                 DynamicDataOwnerType.Method, "Normalize", _
                                                                                 DynamicDataVaries.MayNotVary, _
                                                                                 DynamicDataScope.internal, _
                                                                                 DynamicDataType.Generic, False, _
                                                                                 "", 0, "", _
                                                                                 True, Nothing, SolutionType.NotASolution)

        _normalize = New FieldData(dynamicDataDesc, Nothing, "", "Normalize")
        _normalize.IsVariable = False
        _normalize.UiText = "Normalize"
        _normalize.Visibility = FieldDataVisibility.MethodDefinition
        _normalize.Value = CreateValueType(avalibleValues)

    End Sub

    Private Sub InitializeChangeAllSolutions(ByVal config As ModelConfiguration)
        Dim avalibleValues As Util.KeyValueList

        avalibleValues = config.runSettingsChangeAllSolutions
        ' Same inclusion rule as refresh, applied to the change all solutions list.
        If String.Compare(CType(avalibleValues.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useChangeAllSolutions = True
        Else
            _useChangeAllSolutions = False
            Exit Sub
        End If


        Dim dynamicDataDesc As DynamicDataDescriptor = New DynamicDataDescriptor("", _
                                                                                 DynamicDataOwnerType.Method, "Change all solutions", _
                                                                                 DynamicDataVaries.MayNotVary, _
                                                                                 DynamicDataScope.internal, _
                                                                                 DynamicDataType.Generic, False, _
                                                                                 "", 0, "", _
                                                                                 True, Nothing, SolutionType.NotASolution)

        _changeAllSolutions = New FieldData(dynamicDataDesc, Nothing, "", "Change all solutions")
        _changeAllSolutions.IsVariable = False
        _changeAllSolutions.UiText = "Change all solutions"
        _changeAllSolutions.Visibility = FieldDataVisibility.MethodDefinition
        _changeAllSolutions.Value = CreateValueType(avalibleValues)

    End Sub

    Private Sub InitializeDetection(ByVal config As ModelConfiguration)
        Dim avalibleValues As Util.KeyValueList

        avalibleValues = config.runSettingDetection
        If String.Compare(CType(avalibleValues.ItemValue("Include"), String).ToUpper(), "YES") = 0 Then
            _useDetection = True
        Else
            _useDetection = False
            Exit Sub
        End If

        ' Detection gets no FieldData or descriptor; it saves, loads and verifies itself.
        _detection = New Detection()

    End Sub

    ''' <summary>
    ''' Produces runSettings &gt; (detection output), dataItems &gt; (refresh, normalize, change
    ''' all, sample import id); items that are not included are omitted.
    ''' </summary>
    Friend Sub Save(ByVal method As XmlDocument, ByVal node As XmlNode)

        Dim myNode As XmlElement
        Dim workNode As XmlNode

        myNode = method.CreateElement(_RUN_SETTINGS_ELEMENT_NAME)
        node.AppendChild(myNode)
        workNode = myNode
        ' Detection writes directly under runSettings, before the dataItems element exists.
        If _useDetection Then _detection.Save(method, workNode)

        myNode = method.CreateElement(_RUN_SETTINGS_DATA_ELEMENT_NAME)
        workNode.AppendChild(myNode)
        workNode = myNode

        ' This write order matches the read order in Load.
        If _useRefresh Then _refresh.Save(method, workNode)
        If _useNormalize Then _normalize.Save(method, workNode)
        If _useChangeAllSolutions Then _changeAllSolutions.Save(method, workNode)
        If _useSampleImportId Then _sampleImportId.Save(method, workNode)
    End Sub

    ''' <summary>
    ''' SelectSingleNode is relative to node, so runSettings must be a direct child of it.
    ''' </summary>
    Friend Sub Load(ByVal node As XmlNode, ByVal version As String)

        Dim workNode As XmlNode
        workNode = node.SelectSingleNode(_RUN_SETTINGS_ELEMENT_NAME)
        If Not workNode Is Nothing Then
        Else
            Throw New ModelException("Section for run settings missing (runSettings.")
        End If

        ' Detection reads from the runSettings node, before the code descends into dataItems.
        If _useDetection Then _detection.Load(workNode, version)
        workNode = workNode.SelectSingleNode(_RUN_SETTINGS_DATA_ELEMENT_NAME)

        If Not workNode Is Nothing Then
        Else
            Throw New ModelException("Section for data classifier objects missing (dataItems.")
        End If
        ' Items are loaded only when this configuration includes them; saved items whose use flag
        ' is off are ignored.
        If _useRefresh Then _refresh.Load(workNode, version)
        If _useNormalize Then _normalize.Load(workNode, version)
        If _useChangeAllSolutions Then _changeAllSolutions.Load(workNode, version)
        If _useSampleImportId Then _sampleImportId.Load(workNode, version)
    End Sub

    ''' <summary>
    ''' Every included item is checked, with no early exit, so the message lists all failures; the
    ''' result is False if any check fails.
    ''' </summary>
    Friend Overloads Function Verify(ByVal message As System.Text.StringBuilder) As Boolean
        Dim retValue As Boolean = True
        Dim tSB As System.Text.StringBuilder

        If _useRefresh Then
            ' Each item verifies into a fresh builder, so its detail text can follow a header from
            ' the message manager and end with a newline.
            tSB = New System.Text.StringBuilder
            If Not _refresh.Value.Verify(tSB) Then
                message.Append(MessageManager.Instance.GetMessageText("runSettingsVerificationMessages", "invalidRefresh") & tSB.ToString() & System.Environment.NewLine)
                retValue = False
            End If
        End If

        If _useNormalize Then
            tSB = New System.Text.StringBuilder
            If Not _normalize.Value.Verify(tSB) Then
                message.Append(MessageManager.Instance.GetMessageText("runSettingsVerificationMessages", "invalidNormalize") & tSB.ToString() & System.Environment.NewLine)
                retValue = False
            End If
        End If

        If _useChangeAllSolutions Then
            tSB = New System.Text.StringBuilder
            If Not _changeAllSolutions.Value.Verify(tSB) Then
                message.Append(MessageManager.Instance.GetMessageText("runSettingsVerificationMessages", "invalidChangeAll") & tSB.ToString() & System.Environment.NewLine)
                retValue = False
            End If
        End If

        If _useSampleImportId Then
            tSB = New System.Text.StringBuilder
            If Not _sampleImportId.Value.Verify(tSB) Then
                message.Append(MessageManager.Instance.GetMessageText("runSettingsVerificationMessages", "invalidSampleImportId") & tSB.ToString() & System.Environment.NewLine)
                retValue = False
            End If
        End If

        If _useDetection Then
            ' The detection check appends straight to the caller's builder, without a header or a
            ' temporary builder.
            If Not Detection.Verify(message) Then retValue = False
        End If

        Return retValue
    End Function

End Class
