' Holds the immobilization wizard's shared constants, its shared wizard state, a few helpers, and
' the exception type the wizard raises. TryParseInteger and VerifySolutionName check user input
' and report results through ByRef parameters. CreatePrintoutXMLDocument reads the immobilization
' property bag through WizardService_gb, so that variable must be assigned before it is called. It
' loads seven flowcell settings, writes only the used flowcells whose mode matches the stored
' detection type, and then appends the custom methods XML. ImmobilizationException stores its enum
' member name in the base exception, and its Type property parses that name back.
Imports System.Text
Imports Solrato.S200.Control.ApplicationManagement

''' <summary>
''' Global functions, constants and variables
''' </summary>
Module [Global]

#Region "Constants"

    ''' <summary>
    ''' These mode values are compared with the detection type stored under DETECTIONTYPE_KEY. That
    ''' comparison decides which flowcells appear in the printout.
    ''' </summary>
    Public Const [SINGLE] As Integer = 1
    Public Const DUAL As Integer = 2
    Public Const MULTI As Integer = 4

    Public Const EXITCODE_MODULEID As Integer = 249
    Public Const PRECONCENTRATIONFAILED_EXITCODE As Integer = 1
    Public Const PULSESTARTFAILED_EXITCODE As Integer = 2
    Public Const INVALIDCUSTOMCOMMAND_EXITCODE As Integer = 3
    Public Const EXCEPTION_EXITCODE As Integer = 4
    Public Const SUBSEQUENCE_EXITCODE As Integer = 5

    ''' <summary>
    ''' VerifySolutionName checks this limit against the trimmed text. A 30-character name passes
    ''' and a 31-character name fails.
    ''' </summary>
    Public Const MAX_SOLUTIONNAME_LENGTH As Integer = 30

    Public Const BASELINE_RPOINT As String = "Baseline" ' Resonance point name
    Public Const LIGAND_RPOINT As String = "Ligand" ' Resonance point name
    Public Const IMMOBILIZED_RPOINT As String = "Immobilized" ' Resonance point name
    Public Const PRECONC_RPOINT_PREFIX As String = "PreConc" ' Resonance point name
    Public Const PULSE_RPOINT_PREFIX As String = "Pulse" ' Resonance point name

    Public Const AIMFORLOG_STREAMNAME As String = "AimForLigandLevelLog"
    Public Const AIMFOR_MAX As Integer = 100000
    Public Const AIMFOR_MIN As Integer = 10

#Region "ConfigKeys"

    Public Const CONFIG_SECTION As String = "Config"
    Public Const DEFAULTCHIP_KEY As String = "DefaultChip"
    Public Const RACK1_KEY As String = "Rack1"
    Public Const RACK2_KEY As String = "Rack2"
    Public Const DEFAULTAIMFORWASHSOLUTION_KEY As String = "DefaultAimForWashSolution"
#End Region ' ConfigKeys

#Region "Bags"
    ''' <summary>
    ''' CreatePrintoutXMLDocument looks for a bag with this name. If it is absent, the printout
    ''' holds only the empty root element.
    ''' </summary>
    Public Const IMMOBILIZATION_BAG As String = "Immobilization"
#End Region ' Bags

#Region "Keys"
    ''' <summary>
    ''' Both keys are read from the immobilization bag. A missing chip gives an empty string, and a
    ''' missing detection type defaults to SINGLE.
    ''' </summary>
    Public Const CHIP_KEY As String = "Chip"
    Public Const DETECTIONTYPE_KEY As String = "DetectionType"
#End Region ' Keys

#Region "Report section names"
    Public Const REPORTSECTION_IMMOBILIZATIONRESULTS As String = "ImmobilizationWizardResults"
#End Region

#End Region

#Region "Shared variables"

    ''' <summary>
    ''' This state is shared across the wizard. CreatePrintoutXMLDocument dereferences
    ''' WizardService_gb without a check, so it must be set first.
    ''' </summary>
    Public WizardService_gb As WizardService
    Public WizardDefinition_gb As WizardDefinition
    Public Chips_gb As ChipCollection

#End Region ' Shared variables
    ''' <summary>
    ''' The text is parsed as a Double with the Integer number style and the current culture.
    ''' Leading and trailing whitespace and a leading sign are accepted, but a decimal point is not.
    ''' On failure returnedValue is left untouched.
    ''' </summary>
    Public Function TryParseInteger(ByVal text As String, ByRef returnedValue As Integer) As Boolean
        Dim doubleValue As Double
        If Double.TryParse(text, Globalization.NumberStyles.Integer, Globalization.NumberFormatInfo.CurrentInfo, doubleValue) Then
            ' The range check runs before CInt so that out-of-range input returns False instead of
            ' throwing. For example, "3000000000" parses as a Double but fails here.
            If doubleValue > Int32.MaxValue OrElse doubleValue < Int32.MinValue Then
                Return False
            End If
            returnedValue = CInt(doubleValue)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Three checks run in order: forbidden characters, then empty, then length. The first failing
    ''' check builds the message, sets returnedErrorMessage and returns False. returnedText is set
    ''' only on success. dataName must be non-empty, because the illegal-character message calls
    ''' Substring(0, 1) on it.
    ''' </summary>
    Public Function VerifySolutionName(ByVal text As String, ByVal dataName As String, _
    ByRef returnedText As String, ByRef returnedErrorMessage As String) As Boolean

        Dim builder As New StringBuilder
        text = text.Trim
        If text.IndexOf(""""c) >= 0 OrElse text.IndexOf("!"c) >= 0 OrElse text.IndexOf("~"c) >= 0 Then
            builder.Append("Illegal character(s) in ")
            builder.Append(dataName.ToLower)
            builder.Append("."c)
            builder.Append(ControlChars.Lf)
            ' This capitalizes only the first letter of dataName. For example, "LIGAND solution"
            ' becomes "Ligand solution" at the start of the second message line.
            builder.Append(dataName.Substring(0, 1).ToUpper)
            builder.Append(dataName.Substring(1).ToLower)
            builder.Append(" may not include quotation marks (""), exclamation marks (!) or the ~ character.")
            returnedErrorMessage = builder.ToString
            Return False
        End If
        ' This check runs after trimming, so input made only of spaces counts as missing. Input
        ' such as " ! " is reported as having illegal characters, not as missing.
        If text = "" Then
            builder.Append("Missing ")
            builder.Append(dataName.ToLower)
            builder.Append("."c)
            returnedErrorMessage = builder.ToString
            Return False
        End If
        ' The length is measured after trimming. For example, "  abc  " counts as 3 characters.
        If text.Length > MAX_SOLUTIONNAME_LENGTH Then
            builder.Append("To many characters in ")
            builder.Append(dataName.ToLower)
            builder.Append(". Maximum number of characters is ")
            builder.Append(MAX_SOLUTIONNAME_LENGTH.ToString)
            builder.Append("."c)
            returnedErrorMessage = builder.ToString
            Return False
        End If
        returnedText = text
        Return True
    End Function

    ''' <summary>
    ''' The help topic name is "Immobilization_" followed by the enum member name. Any exception
    ''' from the help system is shown to the user through ControlSoftware instead of being
    ''' propagated.
    ''' </summary>
    Public Sub MyShowHelpTopic(ByVal owner As System.Windows.Forms.Form, ByVal topic As HelpTopics)
        Try
            Help.HelpManager.Instance.ShowHelp(owner, HelpNavigator.Topic, "Immobilization_" & topic.ToString)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(owner, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The XML declaration and the "immobilization" root are always created. Everything else
    ''' depends on the immobilization bag existing.
    ''' </summary>
    Public Function CreatePrintoutXMLDocument() As Xml.XmlDocument
        Dim readDoc As New Xml.XmlDocument
        readDoc.AppendChild(readDoc.CreateXmlDeclaration("1.0", "iso8859-1", String.Empty))
        Dim immobilizationElement As Xml.XmlElement = readDoc.CreateElement("immobilization")
        readDoc.AppendChild(immobilizationElement)
        Dim attribute As Xml.XmlAttribute
        If Not WizardService_gb.PropertyBags.ContainsBag(IMMOBILIZATION_BAG) Then
            Return readDoc
        End If
        Dim immobilizationBag As XmlBag = WizardService_gb.PropertyBags.GetOrCreateXmlBag(IMMOBILIZATION_BAG)
        ' This object is built from the same property bags. Its own XML is appended after the
        ' setup element at the end.
        Dim customMethodsData As New Global.Solrato.S200.Control.Immobilization.CustomMethods(WizardService_gb.PropertyBags)
        Dim chipString As String = immobilizationBag.GetString(CHIP_KEY, "")
        Dim detectionType As Integer = immobilizationBag.GetInteger(DETECTIONTYPE_KEY, [SINGLE])
        ' There are seven slots, indexes 0 to 6, and each is filled from the bags at position
        ' index + 1, so 1 to 7. Mode, and for slots 0 to 3 the detection text "1" to "4", are
        ' assigned before BagIO runs. Slots 4 to 6 get no detection text here.
        Dim flowcellSettings(6) As FlowcellSettings
        For index = 0 To flowcellSettings.GetUpperBound(0)
            flowcellSettings(index) = New FlowcellSettings
            Select Case index
                Case 0, 1, 2, 3
                    flowcellSettings(index).ImobilizationMode = [SINGLE]
                    flowcellSettings(index).DetectionText = (index + 1).ToString
                Case 4, 5
                    flowcellSettings(index).ImobilizationMode = DUAL
                Case 6
                    flowcellSettings(index).ImobilizationMode = MULTI
            End Select
            flowcellSettings(index).BagIO(WizardService_gb.PropertyBags, BagIODirection.FromBag, index + 1)
        Next
        Dim setupElement As Xml.XmlElement = readDoc.CreateElement("setup")
        immobilizationElement.AppendChild(setupElement)
        Dim chipElement As Xml.XmlElement = readDoc.CreateElement("chip")
        chipElement.InnerText = chipString
        setupElement.AppendChild(chipElement)
        Dim detectionTypeElement As Xml.XmlElement = readDoc.CreateElement("mode")
        detectionTypeElement.InnerText = detectionType.ToString
        setupElement.AppendChild(detectionTypeElement)
        ' A flowcell is written only if it is used and its mode equals the detection type. For
        ' example, detection type 2 (DUAL) can output at most slots 4 and 5.
        For index = 0 To flowcellSettings.GetUpperBound(0)
            If flowcellSettings(index).UseFlowcell AndAlso flowcellSettings(index).ImobilizationMode = detectionType Then
                Dim flowcellElement As Xml.XmlElement = readDoc.CreateElement("flowcell")
                setupElement.AppendChild(flowcellElement)
                Dim flowcellNumberElement As Xml.XmlElement = readDoc.CreateElement("number")
                flowcellNumberElement.InnerText = flowcellSettings(index).DetectionText
                flowcellElement.AppendChild(flowcellNumberElement)
                Dim procedureElement As Xml.XmlElement = readDoc.CreateElement("procedure")
                ' Each procedure is mapped to display text. Any unrecognized procedure value is
                ' written as "#Error".
                Select Case flowcellSettings(index).Procedure
                    Case Global.Solrato.S200.Control.Immobilization.ImmobilizationProcedure.Blank
                        procedureElement.InnerText = "Blank immobilization"
                    Case Global.Solrato.S200.Control.Immobilization.ImmobilizationProcedure.TargetLevel
                        procedureElement.InnerText = "Aim for immobilized level"
                    Case Global.Solrato.S200.Control.Immobilization.ImmobilizationProcedure.TimeAndFlow
                        procedureElement.InnerText = "Specify contact time and flow rate"
                    Case Else
                        procedureElement.InnerText = "#Error"
                End Select
                flowcellElement.AppendChild(procedureElement)
                Dim MethodElement As Xml.XmlElement = readDoc.CreateElement("method")
                MethodElement.InnerText = flowcellSettings(index).MethodName
                ' The custom attribute is "1" for a custom method and "0" otherwise.
                attribute = readDoc.CreateAttribute("custom")
                If flowcellSettings(index).MethodIsCustom Then
                    attribute.Value = "1"
                Else
                    attribute.Value = "0"
                End If
                MethodElement.Attributes.Append(attribute)
                flowcellElement.AppendChild(MethodElement)
                ' Only non-blank procedures write the ligand solution. The molecular weight and
                ' the dilution elements follow only when their flags are set. The ligandElement
                ' variable is reused for each of these appended elements.
                If flowcellSettings(index).Procedure <> ImmobilizationProcedure.Blank Then
                    Dim ligandElement As Xml.XmlElement = readDoc.CreateElement("ligand")
                    ligandElement.InnerText = flowcellSettings(index).LigandSolution
                    flowcellElement.AppendChild(ligandElement)

                    If flowcellSettings(index).LigandMolecularWeightIsAvailable Then
                        ' Molecular weight
                        ligandElement = readDoc.CreateElement("ligandMolecularWeight")
                        ligandElement.InnerText = flowcellSettings(index).LigandMolecularWeight.ToString
                        flowcellElement.AppendChild(ligandElement)
                    End If

                    ' Diluation
                    If flowcellSettings(index).DiluteLigand Then
                        ligandElement = readDoc.CreateElement("diluteLigandPercent")
                        ligandElement.InnerText = flowcellSettings(index).DiluteWithPercent.ToString
                        flowcellElement.AppendChild(ligandElement)
                        ligandElement = readDoc.CreateElement("diluteLigandSolution")
                        ligandElement.InnerText = flowcellSettings(index).DiluteWithSolution
                        flowcellElement.AppendChild(ligandElement)
                    End If
                End If
                ' Target-level runs add the target level. The wash solution element takes its
                ' value from RegenerationSolution.
                If flowcellSettings(index).Procedure = ImmobilizationProcedure.TargetLevel Then
                    Dim targetLevelElement As Xml.XmlElement = readDoc.CreateElement("targetLevel")
                    targetLevelElement.InnerText = flowcellSettings(index).TargetLevel.ToString
                    flowcellElement.AppendChild(targetLevelElement)
                    Dim washSolutionElement As Xml.XmlElement = readDoc.CreateElement("washSolution")
                    washSolutionElement.InnerText = flowcellSettings(index).RegenerationSolution
                    flowcellElement.AppendChild(washSolutionElement)
                End If
                ' Time-and-flow runs add the contact time and the flow rate as their ToString
                ' values.
                If flowcellSettings(index).Procedure = ImmobilizationProcedure.TimeAndFlow Then
                    Dim contactTimeElement As Xml.XmlElement = readDoc.CreateElement("contactTime")
                    contactTimeElement.InnerText = flowcellSettings(index).ContactTime.ToString
                    flowcellElement.AppendChild(contactTimeElement)
                    Dim flowElement As Xml.XmlElement = readDoc.CreateElement("flow")
                    flowElement.InnerText = flowcellSettings(index).FlowRate.ToString
                    flowcellElement.AppendChild(flowElement)
                End If
            End If
        Next
            ' The custom methods element is appended after the setup element. It is reached only
            ' when the bag exists, because the early return skips it.
            immobilizationElement.AppendChild(customMethodsData.CreatePrintoutXML(readDoc))
            Return readDoc
    End Function

    ''' <summary>
    ''' Custom method names are returned unchanged. Among built-in names, only "Biotin Capture" is
    ''' renamed, to "SA-biotin capture"; every other name passes through unchanged.
    ''' </summary>
    Public Function UpdateMethodName(ByVal methodName As String, ByVal isCustom As Boolean) As String
        If isCustom Then
            Return methodName
        End If
        If methodName = "Biotin Capture" Then
            Return "SA-biotin capture"
        End If
        Return methodName
    End Function

End Module

''' <summary>
''' Each constructor passes the enum member's name to the base exception as its type string, with
''' optional arguments and an optional inner exception. The Type property recovers that enum value.
''' </summary>
Friend Class ImmobilizationException
    Inherits Solrato.ExceptionManagement.SolratoException

#Region "Properties"

    Public Overloads ReadOnly Property Type() As ImmobilizationExceptionType
        Get
            ' Enum.Parse runs with ignoreCase set to True. Every constructor stores type.ToString,
            ' so the name round-trips back to the same member.
            Return CType(System.Enum.Parse(GetType(ImmobilizationExceptionType), MyBase.Type, True), ImmobilizationExceptionType)
        End Get
    End Property

#End Region ' Properties

#Region "Construction"

    Public Sub New(ByVal type As ImmobilizationExceptionType)
        MyBase.New(type.ToString)
    End Sub

    Public Sub New(ByVal type As ImmobilizationExceptionType, ByVal exception As Exception)
        MyBase.New(type.ToString, exception)
    End Sub

    Public Sub New(ByVal type As ImmobilizationExceptionType, ByVal arguments() As String)
        MyBase.New(type.ToString, arguments)
    End Sub

    ''' <summary>
    ''' The single argument is wrapped in a one-element array. This makes it equivalent to the
    ''' arguments overload with one entry.
    ''' </summary>
    Public Sub New(ByVal type As ImmobilizationExceptionType, ByVal singleArgument As String)
        MyBase.New(type.ToString, New String() {singleArgument})
    End Sub

    Public Sub New(ByVal type As ImmobilizationExceptionType, ByVal arguments() As String, ByVal exception As Exception)
        MyBase.New(type.ToString, arguments, exception)
    End Sub

#End Region ' Construction

End Class
