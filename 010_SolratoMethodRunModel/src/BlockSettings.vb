' Holds five optional block settings: refresh, temperature, baseline flow, normalize on
' temperature change and buffer change. Each one is switched on by an "Include" entry in the
' method manager's configuration. The constructor reads that configuration and builds a FieldData
' only for included settings, so an excluded setting keeps a False use flag and a Nothing field.
' Save and Load write and read the included settings under blockSettings/dataItems in the same
' fixed order, and Verify checks each included value and gathers messages. The typed properties
' cast the stored value to its concrete value type, so callers must check the matching use flag
' first.
Imports Solrato.MethodRun.Util
Imports Solrato.MessageManagement

Public Class BlockSettings
	Inherits BaseSettings

#Region " private parameters "

	''' <summary>
	''' Set once by the constructor and never changed afterwards; Save, Load and Verify touch a
	''' field only when its flag is True.
	''' </summary>
	Private _useRefresh As Boolean
	Private _useTemperature As Boolean
	Private _useBaselineFlow As Boolean
	Private _useNormalizeOnTemperatureChange As Boolean
	Private _useBufferChange As Boolean

	''' <summary>
	''' Each stays Nothing when its setting is not included in the configuration.
	''' </summary>
	Private _refresh As FieldData
	Private _temperature As FieldData
	Private _baselineFlow As FieldData
	Private _normalizeOnTemperatureChange As FieldData
	Private _bufferChange As FieldData

	''' <summary>
	''' Save creates these element names and Load looks for them, so both must use the same values.
	''' </summary>
	Private Const _BLOCK_SETTINGS_ELEMENT_NAME As String = "blockSettings"
	Private Const _BLOCK_SETTINGS_DATA_ELEMENT_NAME As String = "dataItems"

#End Region

	''' <summary>
	''' Each initializer reads its own configuration list and sets only its own flag and field, so
	''' the calls do not depend on one another's results.
	''' </summary>
	Friend Sub New()

		MyBase.New()

		' Initialize Refresh
		InitializeRefresh()

		' Initialize Temperature
		InitializeTemperature()

		' Initialize Baseline Flow
		InitializeBaselineFlow()

		InitializeNormalizeOnTemperatureChange()

		InitializeBufferChange()

	End Sub

#Region "Public Properties"

#Region "Properties Use"

	''' <summary>
	''' Lets callers test whether a setting exists before they use the typed properties, which would
	''' dereference a Nothing field for an excluded setting.
	''' </summary>
	Friend ReadOnly Property useRefresh() As Boolean
		Get
			Return _useRefresh
		End Get
	End Property

	Friend ReadOnly Property useTemperature() As Boolean
		Get
			Return _useTemperature
		End Get
	End Property

	Friend ReadOnly Property useBaselineFlow() As Boolean
		Get
			Return _useBaselineFlow
		End Get
	End Property

	Friend ReadOnly Property useBufferChange() As Boolean
		Get
			Return _useBufferChange
		End Get
	End Property

	Friend ReadOnly Property useNormalizeOnTemperatureChange() As Boolean
		Get
			Return _useNormalizeOnTemperatureChange
		End Get
	End Property

#End Region

	''' <summary>
	''' Reads through the BooleanValue held by the FieldData, so it needs useRefresh to be True.
	''' </summary>
	Public ReadOnly Property Refresh() As Boolean
		Get
			Return CType(_refresh.Value, BooleanValue).Value
		End Get
	End Property

	''' <summary>
	''' Writes into the same BooleanValue object that Save later serializes.
	''' </summary>
	Friend WriteOnly Property SetRefresh() As Boolean
		Set(ByVal value As Boolean)
			CType(_refresh.Value, BooleanValue).Value = value
		End Set
	End Property

	''' <summary>
	''' The value is an IntegerRangeValue, whose bounds are exposed by TemperatureMin and
	''' TemperatureMax.
	''' </summary>
	Public ReadOnly Property Temperature() As Integer
		Get
			Return CType(_temperature.Value, IntegerRangeValue).Value
		End Get
	End Property

	Friend WriteOnly Property SetTemperature() As Integer
		Set(ByVal value As Integer)
			CType(_temperature.Value, IntegerRangeValue).Value = value
		End Set
	End Property

	Public ReadOnly Property NormalizeOnTemperatureChange() As Boolean
		Get
			Return CType(_normalizeOnTemperatureChange.Value, BooleanValue).Value
		End Get
	End Property

	Friend WriteOnly Property SetNormalizeOnTemperatureChange() As Boolean
		Set(ByVal value As Boolean)
			CType(_normalizeOnTemperatureChange.Value, BooleanValue).Value = value
		End Set
	End Property

	''' <summary>
	''' The baseline flow is held as text in a StaticSetValue and converted with CInt, so a stored
	''' "50" returns 50 and text that is not numeric raises an InvalidCastException.
	''' </summary>
	Public ReadOnly Property BaselineFlow() As Integer
		Get
			Return CInt(CType(_baselineFlow.Value, StaticSetValue).Value)
		End Get
	End Property

	''' <summary>
	''' Stores the number as text, for example 50 becomes "50", to match the string-based
	''' StaticSetValue.
	''' </summary>
	Friend WriteOnly Property SetBaselineFlow() As Integer
		Set(ByVal value As Integer)
			CType(_baselineFlow.Value, StaticSetValue).Value = CStr(value)
		End Set
	End Property

	Public ReadOnly Property BufferChange() As String
		Get
			' This is the only typed getter that guards against an excluded setting; it returns
			' Nothing instead of failing.
			If _bufferChange Is Nothing Then
				Return Nothing
			End If
			Return CType(_bufferChange.Value, StaticSetValue).Value
		End Get
	End Property

	Friend WriteOnly Property SetBufferChange() As String
		Set(ByVal value As String)
			CType(_bufferChange.Value, StaticSetValue).Value = value
		End Set
	End Property

#End Region

#Region "Private Functions"

#Region "Constructors Sub"
	''' <summary>
	''' Each initializer follows the same pattern: it reads the configuration list, decides
	''' inclusion, and only then builds the descriptor, the FieldData and its value.
	''' </summary>
	Private Sub InitializeRefresh()

		Dim dynamicDataDesc As DynamicDataDescriptor

		' Refresh.
		Dim v As KeyValueList = MethodManager.Instance.Configuration.blockRefresh

		' ToUpper makes the test case-insensitive, so "yes" or "Yes" includes the setting; any
		' other text, such as "No", excludes it and leaves _refresh as Nothing.
		If String.Compare(CStr(v.ItemValue("Include")).ToUpper, "YES") = 0 Then
			_useRefresh = True
		Else
			_useRefresh = False
			Exit Sub
		End If

		dynamicDataDesc = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "Refresh", _
			DynamicDataVaries.MayNotVary, DynamicDataScope.Internal, DynamicDataType.Generic, _
			False, "", 0, "", True, Nothing, SolutionType.NotASolution)

		' Marked as fixed (not variable) and shown only in the method definition.
		_refresh = New FieldData(dynamicDataDesc, Nothing, "", "Refresh")
		_refresh.IsVariable = False
		_refresh.UiText = "Refresh"
		_refresh.Visibility = FieldDataVisibility.MethodDefinition
		' The value object is built from the same configuration list, so its kind and its allowed
		' values or limits come from configuration.
		_refresh.Value = CreateValueType(v)

	End Sub

	Private Sub InitializeTemperature()

		Dim dynamicDataDesc As DynamicDataDescriptor

		' Temperature.
		Dim v As KeyValueList = MethodManager.Instance.Configuration.blockTemperature

		If String.Compare(CStr(v.ItemValue("Include")).ToUpper, "YES") = 0 Then
			_useTemperature = True
		Else
			_useTemperature = False
			Exit Sub
		End If

		dynamicDataDesc = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "Temperature", _
			DynamicDataVaries.MayNotVary, DynamicDataScope.Internal, DynamicDataType.Generic, _
			False, "", 0, "", True, Nothing, SolutionType.NotASolution)

		_temperature = New FieldData(dynamicDataDesc, Nothing, "", "Temperature")
		_temperature.IsVariable = False
		_temperature.UiText = "Temperature"
		_temperature.Visibility = FieldDataVisibility.MethodDefinition
		' Builds an IntegerRangeValue here; the Temperature, TemperatureMin and TemperatureMax
		' casts rely on this.
		_temperature.Value = CreateValueType(v)
	End Sub

	Private Sub InitializeBaselineFlow()

		Dim dynamicDataDesc As DynamicDataDescriptor

		' Baseline Flow.
		Dim v As KeyValueList = MethodManager.Instance.Configuration.blockBaselineFlow

		If String.Compare(CStr(v.ItemValue("Include")).ToUpper, "YES") = 0 Then
			_useBaselineFlow = True
		Else
			_useBaselineFlow = False
			Exit Sub
		End If

		dynamicDataDesc = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "Baseline Flow", _
			DynamicDataVaries.MayNotVary, DynamicDataScope.Internal, DynamicDataType.Generic, _
			False, "", 0, "", True, Nothing, SolutionType.NotASolution)

		_baselineFlow = New FieldData(dynamicDataDesc, Nothing, "", "Baseline Flow")
		_baselineFlow.IsVariable = False
		_baselineFlow.UiText = "Baseline Flow"
		_baselineFlow.Visibility = FieldDataVisibility.MethodDefinition
		' Builds a StaticSetValue here; the BaselineFlow and AvailiableBaselineFlowValues casts
		' rely on this.
		_baselineFlow.Value = CreateValueType(v)

	End Sub


	Private Sub InitializeBufferChange()

		Dim dynamicDataDesc As DynamicDataDescriptor

		Dim v As KeyValueList = MethodManager.Instance.Configuration.blockBufferChange
		If String.Compare(CStr(v.ItemValue("Include")).ToUpper, "YES") = 0 Then
			_useBufferChange = True
		Else
			_useBufferChange = False
			Exit Sub
		End If

		dynamicDataDesc = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "BufferChange", _
			DynamicDataVaries.MayNotVary, DynamicDataScope.Internal, DynamicDataType.Generic, _
			False, "", 0, "", True, Nothing, SolutionType.NotASolution)

		' The descriptor is named "BufferChange" but the field and UI text are "Buffer"; Verify
		' puts UiText into its message, so users see "Buffer".
		_bufferChange = New FieldData(dynamicDataDesc, Nothing, "", "Buffer")
		_bufferChange.IsVariable = False
		_bufferChange.UiText = "Buffer"
		_bufferChange.Visibility = FieldDataVisibility.MethodDefinition
		_bufferChange.Value = CreateValueType(v)

	End Sub


	Private Sub InitializeNormalizeOnTemperatureChange()

		Dim dynamicDataDesc As DynamicDataDescriptor

		Dim v As KeyValueList = MethodManager.Instance.Configuration.blockNormalizeOnTemperatureChange
		If String.Compare(CStr(v.ItemValue("Include")).ToUpper, "YES") = 0 Then
			_useNormalizeOnTemperatureChange = True
		Else
			_useNormalizeOnTemperatureChange = False
			Exit Sub
		End If

		dynamicDataDesc = New DynamicDataDescriptor("", DynamicDataOwnerType.Method, "Normalize on temperature change", _
			DynamicDataVaries.MayNotVary, DynamicDataScope.Internal, DynamicDataType.Generic, _
			False, "", 0, "", True, Nothing, SolutionType.NotASolution)

		_normalizeOnTemperatureChange = New FieldData(dynamicDataDesc, Nothing, "", "Normalize on temperature change")
		_normalizeOnTemperatureChange.IsVariable = False
		_normalizeOnTemperatureChange.UiText = "Normalize on temperature change"
		_normalizeOnTemperatureChange.Visibility = FieldDataVisibility.MethodDefinition
		' Verify checks this value only when temperature is also included.
		_normalizeOnTemperatureChange.Value = CreateValueType(v)

	End Sub

#End Region

#End Region

#Region " Public Methods "

#Region "Save Methods"

	''' <summary>
	''' Appends blockSettings to the given node, then dataItems under it, and moves node down each
	''' time so every included FieldData writes into dataItems. An excluded setting writes nothing.
	''' </summary>
	Friend Sub Save(ByVal method As Xml.XmlDocument, ByVal node As Xml.XmlNode)

		Dim blockSettingsElement As Xml.XmlElement = method.CreateElement(_BLOCK_SETTINGS_ELEMENT_NAME)
		node.AppendChild(blockSettingsElement)

		node = blockSettingsElement

		' create the data array
		blockSettingsElement = method.CreateElement(_BLOCK_SETTINGS_DATA_ELEMENT_NAME)
		node.AppendChild(blockSettingsElement)

		node = blockSettingsElement
		' Refresh.
		If _useRefresh Then
			_refresh.Save(method, node)
		End If

		' Temperature.
		If _useTemperature Then
			_temperature.Save(method, node)
		End If

		' Baseline Flow.
		If _useBaselineFlow Then
			_baselineFlow.Save(method, node)
		End If

		' Normalize on temperature change.
		If _useNormalizeOnTemperatureChange Then
			_normalizeOnTemperatureChange.Save(method, node)
		End If

		' Buffer change.
		If _useBufferChange Then
			_bufferChange.Save(method, node)
		End If

	End Sub

#End Region

#Region "Load Methods"

	Friend Sub Load(ByVal node As Xml.XmlNode, ByVal version As String)

		' A missing section throws a ModelException; the message text says "data classifier
		' objects" but names the missing element.
		node = node.SelectSingleNode(_BLOCK_SETTINGS_ELEMENT_NAME)
		If node Is Nothing Then
			Throw New ModelException("Section for data classifier objects missing (" + _BLOCK_SETTINGS_ELEMENT_NAME + ").")
		End If

		' check for the data array
		node = node.SelectSingleNode(_BLOCK_SETTINGS_DATA_ELEMENT_NAME)
		If node Is Nothing Then
			Throw New ModelException("Section for data classifier objects missing (" + _BLOCK_SETTINGS_DATA_ELEMENT_NAME + ").")
		End If

		' Refresh.
		If _useRefresh Then
			_refresh.Load(node, version)
		End If

		' Temperature.
		If _useTemperature Then
			_temperature.Load(node, version)
		End If

		' Baseline Flow.
		If _useBaselineFlow Then
			_baselineFlow.Load(node, version)
		End If

		' Normalize on temperature change.
		If _useNormalizeOnTemperatureChange Then
			_normalizeOnTemperatureChange.Load(node, version)
		End If

		' Buffer change.
		If _useBufferChange Then
			_bufferChange.Load(node, version)
		End If

	End Sub

#End Region

	''' <summary>
	''' Returns the upper bound of the IntegerRangeValue; this needs temperature to be included.
	''' </summary>
	Friend Function TemperatureMax() As Integer

		Return CType(_temperature.Value, IntegerRangeValue).Max

	End Function

	Friend Function TemperatureMin() As Integer

		Return CType(_temperature.Value, IntegerRangeValue).Min

	End Function

	''' <summary>
	''' Returns the allowed choices of the StaticSetValue; this needs baseline flow to be included.
	''' </summary>
	Friend Function AvailiableBaselineFlowValues() As KeyValueList

		Return CType(_baselineFlow.Value, StaticSetValue).AvailableValues

	End Function

	''' <summary>
	''' Unlike BufferChange, this does not guard against an excluded setting.
	''' </summary>
	Friend Function AvailiableBufferChangeValues() As KeyValueList

		Return CType(_bufferChange.Value, StaticSetValue).AvailableValues

	End Function

	''' <summary>
	''' Checks every included value and keeps going after a failure, so one call collects all
	''' problems in message; the result is False if any check fails.
	''' </summary>
	Friend Function Verify(ByVal message As Text.StringBuilder) As Boolean

		Dim verifyStatus As Boolean = True
		Dim Result As System.Text.StringBuilder

		'Temperature
		If _useTemperature Then

			' A new StringBuilder for each check keeps one value's details out of another's
			' message line.
			Result = New System.Text.StringBuilder
			If Not _temperature.Value.Verify(Result) Then
				message.Append(MessageManager.Instance.GetMessageText("blockSettingsVerificationMessages", "invalidTemperature") & " " & _
				Result.ToString & Environment.NewLine)
				verifyStatus = False
			End If

			' Nested under temperature, so normalize is skipped when temperature is excluded even
			' if normalize itself is included.
			If _useNormalizeOnTemperatureChange Then
				Result = New System.Text.StringBuilder
				If Not _normalizeOnTemperatureChange.Value.Verify(Result) Then
					message.Append(MessageManager.Instance.GetMessageText("blockSettingsVerificationMessages", "invalidNormalize") & " " & _
					Result.ToString & Environment.NewLine)
					verifyStatus = False
				End If
			End If
		End If

		' Baseline Flow
		If _useBaselineFlow Then

			Result = New System.Text.StringBuilder
			If Not _baselineFlow.Value.Verify(Result) Then
				message.Append(MessageManager.Instance.GetMessageText("blockSettingsVerificationMessages", "invalidBaselineFlow") & " " & _
				Result.ToString & Environment.NewLine)
				verifyStatus = False
			End If
		End If

		' Refresh.
		If _useRefresh Then

			Result = New System.Text.StringBuilder
			If Not _refresh.Value.Verify(Result) Then
				message.Append(MessageManager.Instance.GetMessageText("blockSettingsVerificationMessages", "invalidRefresh") & " " & _
				Result.ToString & Environment.NewLine)
				verifyStatus = False
			End If
		End If

		'Buffer Change
		If _useBufferChange Then
			Result = New System.Text.StringBuilder
			If Not _bufferChange.Value.Verify(Result) Then
				' Uses the field's UiText as the prefix instead of a text from the message manager
				' as the other checks do.
				message.Append(_bufferChange.UiText & " " & Result.ToString & Environment.NewLine)
				verifyStatus = False
			End If
		End If

		' True only when no included value failed, including when no setting is included at all.
		Return verifyStatus

	End Function
#End Region

End Class
