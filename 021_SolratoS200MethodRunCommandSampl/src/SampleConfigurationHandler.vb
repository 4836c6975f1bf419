' Loads a custom XML configuration section into the shared object returned by
' SampleConfiguration.Instance. The .NET configuration system calls Create with the section node.
' ReadConfiguration then runs a fixed series of readers, and each one scans direct children of the
' section and passes what it finds to SampleConfiguration setters. Create returns the filled
' instance. A missing commandName, ruleType, purposes, purposes default, numberOfKinjects default
' or evaluation purpose default throws ConfigurationErrorsException. Constraints, settings and
' report point groups are optional and are routed by their purpose attribute or element name.
Imports Solrato.MethodRun.Util
Imports System.Configuration
Imports System.Xml

Public Class SampleConfigurationHandler
	Implements IConfigurationSectionHandler

	''' <summary>
	''' parent and configContext are ignored, so the result depends only on the section XML. The
	''' object returned is the shared instance, not a fresh copy.
	''' </summary>
	Public Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal section As XmlNode) As Object Implements IConfigurationSectionHandler.Create
		Return ReadConfiguration(section)
	End Function

	''' <summary>
	''' Each reader stores its values directly on the shared instance. If a reader throws, the
	''' readers after it do not run, but values set by earlier readers stay on the instance.
	''' </summary>
	Private Function ReadConfiguration(ByVal section As XmlNode) As SampleConfiguration
		Dim sampleConfig As SampleConfiguration = SampleConfiguration.Instance

		ReadSampleName(section, sampleConfig)
		ReadRuleType(section)
		ReadNumberOfKinjects(section)
		ReadPurposes(section, sampleConfig)
		ReadConstraints(section)
		ReadSettings(section)
		ReadPredefinedColumns(section)
		ReadEvaluationPurposes(section)
		ReadEvaluationPurposesPredefinedColumnsList(section)
        ReadReportPoints(section)

		Return sampleConfig
	End Function

	Private Sub ReadSampleName(ByVal section As XmlNode, ByVal sampleConfig As SampleConfiguration)
		' A plain name passed to SelectSingleNode matches only direct children of section. If the
		' element exists but has no value attribute, Attributes("value") yields Nothing and .Value
		' throws a NullReferenceException instead of a configuration error.
		Dim sampleNameNode As XmlNode = section.SelectSingleNode("commandName")
		If sampleNameNode Is Nothing Then
			Throw New ConfigurationErrorsException("Command name does not exist.")
		End If
		Dim sampleName As String = sampleNameNode.Attributes("value").Value
        sampleConfig.SetSampleName(sampleName)
	End Sub

	Private Sub ReadRuleType(ByVal section As XmlNode)
		Dim ruleTypeNode As XmlNode = section.SelectSingleNode("ruleType")
		If ruleTypeNode Is Nothing Then
			Throw New ConfigurationErrorsException("Command name does not exist.")
		End If
		Dim ruleType As String = ruleTypeNode.Attributes("value").Value
		SampleConfiguration.Instance.SetRuleType(ruleType)
	End Sub

	''' <summary>
	''' Only six purpose keys are recognised, and any other key is read but ignored. Each recognised
	''' key stores a display name and an integer position.
	''' </summary>
	Private Sub ReadPurposes(ByVal section As XmlNode, ByVal sampleConfig As SampleConfiguration)
		Dim purposesNode As XmlNode = section.SelectSingleNode("purposes")
		If purposesNode Is Nothing Then
			Throw New ConfigurationErrorsException("The purposes are missing")
		End If
        Dim purposeNode As XmlNode
		Dim purposeKey As String
		Dim purposeName, purposePosition As String

		For Each purposeNode In purposesNode
			' Enumerating an XmlNode also yields comment and whitespace nodes, whose Name starts
			' with "#". Filtering on "purpose" skips them and also skips the sibling default
			' element.
			If purposeNode.Name.Equals("purpose") Then
                purposeKey = purposeNode.Attributes("key").Value
                purposeName = purposeNode.Attributes("name").Value
                purposePosition = purposeNode.Attributes("pos").Value
                If purposeKey.Equals("Quality") Then
                    sampleConfig.SetQualityPurposeName(purposeName)
                    ' CInt turns a pos of "3" into 3. A non-numeric pos throws
                    ' InvalidCastException.
                    sampleConfig.SetQualityPurposePosition(CInt(purposePosition))
                ElseIf purposeKey.Equals("Speed") Then
                    sampleConfig.SetSpeedPurposeName(purposeName)
                    sampleConfig.SetSpeedPurposePosition(CInt(purposePosition))
                ElseIf purposeKey.Equals("Kinetics") Then
                    sampleConfig.SetKineticsPurposeName(purposeName)
                    sampleConfig.SetKineticsPurposePosition(CInt(purposePosition))
                ElseIf purposeKey.Equals("Screening") Then
                    sampleConfig.SetScreeningPurposeName(purposeName)
                    sampleConfig.SetScreeningPurposePosition(CInt(purposePosition))
                ElseIf purposeKey.Equals("BindingLevelScreen") Then
                    sampleConfig.SetBindingLevelScreenPurposeName(purposeName)
                    sampleConfig.SetBindingLevelScreenPurposePosition(CInt(purposePosition))
                ElseIf purposeKey.Equals("BufferInjection") Then
                    sampleConfig.SetBufferInjectionPurposeName(purposeName)
                    sampleConfig.SetBufferInjectionPurposePosition(CInt(purposePosition))
                End If

            End If
		Next

		' The default is stored as a purpose key. It is not checked against the keys read in the
		' loop above.
		Dim defaultPurposeNode As XmlNode = purposesNode.SelectSingleNode("default")
		If defaultPurposeNode Is Nothing Then
			Throw New ConfigurationErrorsException("The default purpose is missed!")
        End If
        purposeKey = defaultPurposeNode.Attributes("value").Value
        sampleConfig.SetDefaultPurpose(purposeKey)

    End Sub

	''' <summary>
	''' Each constraints element builds its own list, and its purpose attribute chooses the setter.
	''' A purpose with no matching Case builds the list and then drops it. Every child is read as an
	''' entry without a name filter, so every child node must carry key and value attributes.
	''' </summary>
	Private Sub ReadConstraints(ByVal section As XmlNode)
		Dim node As XmlNode
		For Each node In section
			If node.Name.Equals("constraints") Then
                Dim constraints As New KeyValueList
                Dim constraintNode As XmlNode
                Dim key, value As String
                For Each constraintNode In node
                    key = constraintNode.Attributes("key").Value
                    value = constraintNode.Attributes("value").Value
                    constraints.Add(key, value)
                Next
                ' MergedInj and DoubleMix are accepted here, but ReadSettings has no matching case
                ' for them.
                Dim purpose As String = node.Attributes("purpose").Value
                Select Case purpose
                    Case "Kinetics"
                        SampleConfiguration.Instance.SetKineticsContraints(constraints)
                    Case "Quality"
                        SampleConfiguration.Instance.SetQualityContraints(constraints)
                    Case "Speed"
                        SampleConfiguration.Instance.SetSpeedContraints(constraints)
                    Case "MergedInj"
                        SampleConfiguration.Instance.SetMergedInjectionContraints(constraints)
                    Case "DoubleMix"
                        SampleConfiguration.Instance.SetDoubleMixContraints(constraints)
                    Case "Screening"
                        SampleConfiguration.Instance.SetScreeningContraints(constraints)
                    Case "BindingLevelScreen"
                        SampleConfiguration.Instance.SetBindingLevelScreenContraints(constraints)
                    Case "BufferInjection"
                        SampleConfiguration.Instance.SetBufferInjectionConstraints(constraints)
                End Select
			End If
		Next
	End Sub

	''' <summary>
	''' Works like ReadConstraints for settings elements, but recognises only six purposes. Again,
	''' every child node must carry key and value attributes.
	''' </summary>
	Private Sub ReadSettings(ByVal section As XmlNode)
		Dim node As XmlNode
		For Each node In section
			If node.Name.Equals("settings") Then
                Dim settings As New KeyValueList
                Dim settingNode As XmlNode
                Dim key, value As String
                For Each settingNode In node
                    key = settingNode.Attributes("key").Value
                    value = settingNode.Attributes("value").Value
                    settings.Add(key, value)
                Next
                Dim purpose As String = node.Attributes("purpose").Value
                Select Case purpose
                    Case "Quality"
                        SampleConfiguration.Instance.SetQualitySettings(settings)
                    Case "Kinetics"
                        SampleConfiguration.Instance.SetKineticsSettings(settings)
                    Case "Speed"
                        SampleConfiguration.Instance.SetSpeedSettings(settings)
                    Case "Screening"
                        SampleConfiguration.Instance.SetScreeningSettings(settings)
                    Case "BindingLevelScreen"
                        SampleConfiguration.Instance.SetBindingLevelScreenSettings(settings)
                    Case "BufferInjection"
                        SampleConfiguration.Instance.SetBufferInjectionSettings(settings)
                End Select
			End If
		Next
	End Sub

	''' <summary>
	''' Each predefinedSampleColumns element replaces the list, so only the last one counts. If
	''' there is no such element, Nothing is passed to SetPredefinedColumns. The stored value comes
	''' from the name attribute, not from value.
	''' </summary>
	Private Sub ReadPredefinedColumns(ByVal section As XmlNode)
		Dim predefinedSampleColumnsNode As XmlNode
        Dim predefinedColKeys As KeyValueList = Nothing
        Dim key, value As String

		For Each predefinedSampleColumnsNode In section
			If predefinedSampleColumnsNode.Name.Equals("predefinedSampleColumns") Then
				predefinedColKeys = New KeyValueList
                Dim node As XmlNode
                For Each node In predefinedSampleColumnsNode
                    key = node.Attributes("key").Value
                    value = node.Attributes("name").Value
                    predefinedColKeys.Add(key, value)
                Next
			End If
		Next

        SampleConfiguration.Instance.SetPredefinedColumns(predefinedColKeys)
    End Sub

	''' <summary>
	''' Only the last evaluationPurposes element's list is kept, and its non-evaluationPurpose
	''' children, such as default, are skipped. If the element is absent, Nothing is stored and the
	''' default lookup below then throws.
	''' </summary>
	Private Sub ReadEvaluationPurposes(ByVal section As XmlNode)
		Dim evaluationPurposesNode As XmlNode
		Dim evaluationPurposes As KeyValueList = Nothing
		Dim evaluationPurposeKey, evaluationPurposeName As String

		For Each evaluationPurposesNode In section
			If evaluationPurposesNode.Name.Equals("evaluationPurposes") Then
				evaluationPurposes = New KeyValueList
				Dim evaluationPurposeNode As XmlNode
				For Each evaluationPurposeNode In evaluationPurposesNode
					If evaluationPurposeNode.Name.Equals("evaluationPurpose") Then
						evaluationPurposeKey = evaluationPurposeNode.Attributes("key").Value
						evaluationPurposeName = evaluationPurposeNode.Attributes("name").Value
						evaluationPurposes.Add(evaluationPurposeKey, evaluationPurposeName)
					End If
				Next
			End If
		Next

		SampleConfiguration.Instance.SetEvaluationPurposes(evaluationPurposes)

		' The path selects the default under the first evaluationPurposes element, while the list
		' above comes from the last one.
		Dim defaultNode As XmlNode = section.SelectSingleNode("evaluationPurposes/default")
		If defaultNode Is Nothing Then
			Throw New ConfigurationErrorsException("The default evaluation purpose is missed in configuration file!")
		End If
		evaluationPurposeName = defaultNode.Attributes("value").Value
		SampleConfiguration.Instance.SetDefaultEvaluationPurpose(evaluationPurposeName)
    End Sub

    ''' <summary>
    ''' Stores the injects key/name pairs and derives the largest numeric name. Names that do not
    ''' parse, such as "all", are stored but do not affect the maximum. Negative names also fail to
    ''' raise the maximum above -1. For names "-1" and "all", the maximum stays -1 and the method
    ''' throws.
    ''' </summary>
    Private Sub ReadNumberOfKinjects(ByVal section As XmlNode)
        Dim rConcentrationCyclesNode As XmlNode
        Dim injectsColumns As KeyValueList = Nothing
        Dim numberOfInjection As Integer
        Dim value As String
        Dim key As String
        ' -1 is a marker value, so at least one injects name must parse to 0 or more. For names
        ' "1", "3" and "5" the maximum becomes 5. The maximum is stored as MaxNoOfConcPerCycle.
        Dim maxNumberOfKinjects As Integer = -1

        For Each rConcentrationCyclesNode In section
            If rConcentrationCyclesNode.Name.Equals("numberOfKinjects") Then

                ' The list is reset for each numberOfKinjects element, so the last one wins.
                ' maxNumberOfKinjects is not reset, so the maximum is taken across all such
                ' elements.
                injectsColumns = New KeyValueList
                Dim node As XmlNode
                For Each node In rConcentrationCyclesNode
                    If node.Name.Equals("injects") Then
                        key = node.Attributes("key").Value
                        value = node.Attributes("name").Value
                        injectsColumns.Add(key, value)

                        If Integer.TryParse(value, numberOfInjection) Then
                            If maxNumberOfKinjects < numberOfInjection Then
                                maxNumberOfKinjects = numberOfInjection
                            End If
                        End If
                    End If
                Next
            End If
        Next

        If maxNumberOfKinjects = -1 Then
            Throw New ConfigurationErrorsException("The max number concentration of cycles could not be set!")
        End If
        SampleConfiguration.Instance.SetNumberOfKinjectSettings(injectsColumns)
        SampleConfiguration.Instance.SetMaxNoOfConcPerCycle(maxNumberOfKinjects)

        ' The default is read from the first numberOfKinjects element and converted with CInt. A
        ' non-numeric value throws InvalidCastException.
        Dim defaultNode As XmlNode = section.SelectSingleNode("numberOfKinjects/default")
        If defaultNode Is Nothing Then
            Throw New ConfigurationErrorsException("The default number of Kinjects is missed in configuration file!")
        End If
        value = defaultNode.Attributes("value").Value
        SampleConfiguration.Instance.SetDefaultNumberOfKinjects(CInt(value))

    End Sub

    ''' <summary>
    ''' Groups column values by their evalutionPurpose attribute. The attribute and element names
    ''' must match the XML exactly as spelled here. Children (A,x), (B,y), (A,z) give A: [x, z] and
    ''' B: [y]. The dictionary is created once, so lists keep growing across several definition
    ''' elements.
    ''' </summary>
    Private Sub ReadEvaluationPurposesPredefinedColumnsList(ByVal section As XmlNode)
		Dim evaluationPurposesNode As XmlNode ' Evaluation purposes node
		Dim ruleTypeSampleColumns As KeyValueList = New KeyValueList
		Dim taskSampleColumnsList As ArrayList
		Dim evalutionPurpose As String

		For Each evaluationPurposesNode In section
			If evaluationPurposesNode.Name.Equals("evalutionPurposeSampleColumnsDefinition") Then
				Dim taskSampleColumnDefinitionNode As XmlNode
				For Each taskSampleColumnDefinitionNode In evaluationPurposesNode
					evalutionPurpose = taskSampleColumnDefinitionNode.Attributes("evalutionPurpose").Value
					' A Nothing from ItemValue is treated as an absent key. The first value for a
					' purpose therefore creates its ArrayList, and later values append to the same
					' list.
					If ruleTypeSampleColumns.ItemValue(evalutionPurpose) Is Nothing Then
						taskSampleColumnsList = New ArrayList
						ruleTypeSampleColumns.Add(evalutionPurpose, taskSampleColumnsList)
					End If
					Dim value As String = taskSampleColumnDefinitionNode.Attributes("value").Value
					CType(ruleTypeSampleColumns.ItemValue(evalutionPurpose), ArrayList).Add(value)
				Next
			End If
		Next

		SampleConfiguration.Instance.SetEvaluationPurposesPredefinedList(ruleTypeSampleColumns)

    End Sub

	''' <summary>
	''' Recognises four report point element names and ignores all other children. A repeated
	''' element calls its setter again with a new list.
	''' </summary>
	Private Sub ReadReportPoints(ByVal section As XmlNode)
        Dim rpNode As XmlNode
		For Each rpNode In section
			If rpNode.Name.Equals("reportPointsSpeedQualityKinetics") Then
				SampleConfiguration.Instance.SetReportPointsForSpeedQualityKinetics(ReadReportPointNodes(rpNode))
			ElseIf rpNode.Name.Equals("reportPointsCleanScreen") Then
				SampleConfiguration.Instance.SetReportPointsForCleanScreen(ReadReportPointNodes(rpNode))
            ElseIf rpNode.Name.Equals("reportPointsBindingLevelScreen") Then
                SampleConfiguration.Instance.SetReportPointsForBindingLevelScreen(ReadReportPointNodes(rpNode))
            ElseIf rpNode.Name.Equals("reportPointsBufferInjection") Then
                SampleConfiguration.Instance.SetReportPointsForBufferInjection(ReadReportPointNodes(rpNode))
            End If
		Next
    End Sub

    ''' <summary>
    ''' Returns the raw child XmlNode objects without reading any attributes. Comment nodes inside
    ''' the group are not filtered out, so callers receive them as well.
    ''' </summary>
    Private Function ReadReportPointNodes(ByVal reportPointsNode As XmlNode) As ArrayList
		Dim reportPoints As ArrayList = Nothing
		reportPoints = New ArrayList
        Dim rpNode As XmlNode
		For Each rpNode In reportPointsNode
			reportPoints.Add(rpNode)
		Next
		Return reportPoints
    End Function

End Class
