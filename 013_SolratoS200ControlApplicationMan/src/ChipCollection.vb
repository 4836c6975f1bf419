' Turns chip-type definition files, plain text made of [section] headers and key=value lines, into
' Chip objects, and gathers them into a ChipCollection. ChipCollection scans two instrument
' folders for files with the chip extension and builds one Chip per file, keyed case-insensitively
' by the file name without its extension. The chip named Maintenance is kept apart from the rest.
' Each Chip constructor first calls LoadSections to map section names to their raw text. It may
' merge sections from a referenced alias file, then pulls every setting out of the CONFIG section
' through GetKey, converting text to numbers and flags.
Imports Solrato.Data.DataManagementBase
Imports Solrato.Data.ControlDataManagement

#Region "Documentation"

'    File-name: 
'    	ChipCollection.vb
'
'    Classes:
'    	Chip
'    		Class that represents a chiptype. Something that wraps the information in the .ChipType files
'    	ChipCollection
'			Basic class for handling the default collection of chips

#End Region

''' <summary>
''' Represents a chiptype.
''' </summary>
Public Class Chip

	'Sections, keys and values
	Private Const _CONFIG_SECTION As String = "CONFIG"
	''' <summary>
	''' Key names looked up inside the CONFIG section by GetKey; matching is case-insensitive, so
	''' the spelling in the file may differ in case.
	''' </summary>
	Private Const _DISPLAYNAME_KEY As String = "DisplayName"
	Private Const _ALIAS_KEY As String = "UseSameDefinitionAsChip"
	Private Const _DEFAULT_METHOD_KEY As String = "DefaultMethod"
	Private Const _DEFAULT_LIGANDCONTACTTIME_KEY As String = "DefaultLigandContactTime"
	Private Const _DEFAULT_LIGANDFLOW_KEY As String = "DefaultLigandFlow"
	Private Const _ALLOWPRECONC_KEY As String = "AllowPreConc"
	Private Const _DEFAULT_TARGETLEVEL_KEY As String = "DefaultTargetLevel"
	Private Const _USE_NICKEL_ACTIVATION_KEY As String = "UseNickelActivation"
	Private Const _USE_OLIGO_INJECTION_KEY As String = "UseOligoInjection"
	Private Const _METHOD_SECTION_SUFFIX As String = ":METHOD"

	'CHIP TYPE CONDITIONING
	Private Const _HAS_CONDITIONING As String = "HasConditioning"
	Private Const _CONDITIONING_DEFAULT_HAS_CONDITIONING As String = "ConditioningDefaultHasConditioning"
	Private Const _CONDITIONING_DEFAULT_HAS_CONDITIONING_FOR_GUIDED_RUN As String = "ConditioningDefaultHasConditioningForGuidedRun"
	Private Const _CONDITIONING_ONLY_FOR_CAPTURE As String = "ConditioningOnlyForCapture"
	Private Const _CONDITIONING_NUMBER_OF_INJECTS As String = "ConditioningNumberOfInjects"
	Private Const _CONDITIONING_SOLUTION_NAME As String = "ConditioningSolutionName"
	Private Const _CONDITIONING_CONTACT_TIME As String = "ConditioningContactTime"
	Private Const _CONDITIONING_FLOW_RATE As String = "ConditioningFlowRate"
	Private Const _CONDITIONING_STABILIZATION_PERIOD As String = "ConditioningStabilizationPeriod"

	Private Const _CONDITIONING_USE_EXTRA_WASH As String = "UseExtraWash"
	Private Const _CONDITIONING_EXTRA_WASH_SOLUTION As String = "ExtraWashSolution"
	Private Const _REGENERATION_USE_EXTRA_WASH As String = "RegenerationUseExtraWash"
	Private Const _REGENERATION_EXTRA_WASH_SOLUTION As String = "RegenerationExtraWashSolution"
	Private Const _CAPTURE_USE_EXTRA_WASH As String = "CaptureUseExtraWash"
	Private Const _CAPTURE_EXTRA_WASH_SOLUTION As String = "CaptureExtraWashSolution"

	Private Const _OBSOLETE_KEY As String = "Obsolete"

	'Pick line pre inject
	Private Const _DEFAULT_LIGANDCAPTURE_INJECTIONS As String = "DefaultLigandCaptureInjections"
	Private Const _DEFAULT_CAPTUREREAGENT_INJECTIONS As String = "DefaultCaptureReagentInjections"
	Private Const _DEFAULT_REGENERATION_INJECTIONS As String = "DefaultRegenerationInjections"
	Private Const _DEFAULT_NICKEL_INJECTIONS As String = "DefaultNickelInjections"
	Private Const _DEFAULT_SAMPLE_INJECTIONS As String = "DefaultSampleInjections"
	Private Const _DEFAULT_ENHANCEMENT_INJECTIONS As String = "DefaultEnhancementInjections"

	''' <summary>
	''' Holds the path passed to the constructor once construction ends; while an alias file is
	''' being merged it briefly points at the alias instead.
	''' </summary>
	Private _fileName As String
	''' <summary>
	''' Full path of the alias file built in the constructor, or an empty string when the chip file
	''' names no alias.
	''' </summary>
	Private _useAliasFileName As String = ""
	Private _name As String
	Private _displayName As String
	Private _defaultMethod As String
	Private _defaultLigandContactTime As Integer
	Private _defaultLigandFlow As Integer
	''' <summary>
	''' The initial 10000 doubles as the fallback that the constructor passes to GetKey when neither
	''' file sets a target level.
	''' </summary>
	Private _defaultTargetLevel As Integer = 10000
	Private _allowPreConc As Boolean

	Private _useNickelActivation As Boolean = False
	Private _useOligoInjection As Boolean = False

	' Conditioning 

	Private _hasConditioning As Boolean = False
	Private _conditioningDefaultHasConditioinig As Boolean = False
	Private _conditioningOnlyForCapture As Boolean = False
	Private _conditioningNumberOfInjects As Integer
	Private _conditioningSolutionName As String = ""
	Private _conditioningContactTime As Integer
	Private _conditioningFlowRate As Integer
	Private _conditioningStabilizationPeriod As Integer

	' Extra washes
	Private _conditioningUseExtraWash As Boolean
	Private _conditioningExtraWashSolution As String
	Private _regenerationUseExtraWash As Boolean = False
	Private _regenerationExtraWashSolution As String
	Private _captureUseExtraWash As Boolean = False
	Private _captureExtraWashSolution As String

	Private _obsolete As Boolean

	'Pick line pre inject
	Private _defaultNrOfLigandCaptureInjections As Integer
	Private _defaultNrOfCaptureReagentInjections As Integer
	Private _defaultNrOfRegenerationInjections As Integer
	Private _defaultNrOfNickelInjections As Integer
	Private _defaultNrOfSampleInjections As Integer
	Private _defaultNrOfEnhancementInjections As Integer

#Region "Properties"
	Public ReadOnly Property CaptureExtraWashSolution() As String
		Get
			Return _captureExtraWashSolution
		End Get
	End Property

	Public ReadOnly Property CaptureUseExtraWash() As Boolean
		Get
			Return _captureUseExtraWash
		End Get
	End Property

       ''' <summary>
       ''' True only when a regeneration extra wash is requested but no solution is named, for
       ''' example RegenerationUseExtraWash=True with an empty RegenerationExtraWashSolution; naming
       ''' any solution makes it False.
       ''' </summary>
       Public ReadOnly Property RegenerationUseExtraWashWithBuffer() As Boolean
           Get
               If _regenerationUseExtraWash And (_regenerationExtraWashSolution Is Nothing OrElse _regenerationExtraWashSolution = "") Then
                   Return True
               End If
               Return False
           End Get
       End Property


	Public ReadOnly Property RegenerationUseExtraWash() As Boolean
		Get
			Return _regenerationUseExtraWash
		End Get
	End Property

	Public ReadOnly Property RegenerationExtraWashSolution() As String
		Get
			Return _regenerationExtraWashSolution
		End Get
	End Property


	Public ReadOnly Property HasConditioning() As Boolean
		Get
			Return _hasConditioning
		End Get
	End Property

	Public ReadOnly Property ConditioningDefaultHasConditioning() As Boolean
		Get
			Return _conditioningDefaultHasConditioinig
		End Get
	End Property

	Public ReadOnly Property ConditioningNumberOfInjects() As Integer
		Get
			Return _conditioningNumberOfInjects
		End Get
	End Property


	Public ReadOnly Property ConditioningSolutionName() As String
		Get
			Return _conditioningSolutionName
		End Get
	End Property


	Public ReadOnly Property ConditioningContactTime() As Integer
		Get
			Return _conditioningContactTime
		End Get
	End Property


	Public ReadOnly Property ConditioningFlowRate() As Integer
		Get
			Return _conditioningFlowRate
		End Get
	End Property


	Public ReadOnly Property ConditioningStabilizationPeriod() As Integer
		Get
			Return _conditioningStabilizationPeriod
		End Get
	End Property

	Public ReadOnly Property ConditioningUseExtraWash() As Boolean
		Get
			Return _conditioningUseExtraWash
		End Get
	End Property
	Public ReadOnly Property ConditioningExtraWashSolution() As String
		Get
			Return _conditioningExtraWashSolution
		End Get
	End Property

	Public ReadOnly Property Name() As String
		Get
			Return _name
		End Get
	End Property

	Public ReadOnly Property DisplayName() As String
		Get
			Return _displayName
		End Get
	End Property

	Public ReadOnly Property AllowPreConc() As Boolean
		Get
			Return _allowPreConc
		End Get
	End Property

	Public ReadOnly Property UseNickelActivation() As Boolean
		Get
			Return _useNickelActivation
		End Get
	End Property

	Public ReadOnly Property UseOligoInjection() As Boolean
		Get
			Return _useOligoInjection
		End Get
	End Property

	Public ReadOnly Property DefaultLigandContactTime() As Integer
		Get
			Return _defaultLigandContactTime
		End Get
	End Property

	Public ReadOnly Property DefaultLigandFlow() As Integer
		Get
			Return _defaultLigandFlow
		End Get
	End Property

	Public ReadOnly Property DefaultTargetLevel() As Integer
		Get
			Return _defaultTargetLevel
		End Get
	End Property

	Public ReadOnly Property FileName() As String
		Get
			Return _fileName
		End Get
	End Property

	Public ReadOnly Property AliasFileName() As String
		Get
			Return _useAliasFileName
		End Get
	End Property


	Public ReadOnly Property Obsolete() As Boolean
		Get
			Return _obsolete
		End Get
	End Property

	'Pick line pre injection
	Public ReadOnly Property DefaultNrOfLigandCaptureInjections() As Integer
		Get
			Return _defaultNrOfLigandCaptureInjections
		End Get
	End Property

	Public ReadOnly Property DefaultNrOfCaptureReagentInjections() As Integer
		Get
			Return _defaultNrOfCaptureReagentInjections
		End Get
	End Property

	Public ReadOnly Property DefaultNrOfRegenerationInjections() As Integer
		Get
			Return _defaultNrOfRegenerationInjections
		End Get
	End Property

	Public ReadOnly Property DefaultNrOfNickelInjections() As Integer
		Get
			Return _defaultNrOfNickelInjections
		End Get
	End Property

	Public ReadOnly Property DefaultNrOfSampleInjections() As Integer
		Get
			Return _defaultNrOfSampleInjections
		End Get
	End Property

	Public ReadOnly Property DefaultNrOfEnhancementInjections() As Integer
		Get
			Return _defaultNrOfEnhancementInjections
		End Get
	End Property
#End Region

#Region "Methods"

	''' <summary>
	''' Creates a new instance of a <see cref="Chip"/>
	''' </summary>
	Public Sub New(ByVal fileName As String)

		' Sections must be loaded before any GetKey call, because every lookup below reads from
		' this collection.
		Dim chipSections As OrderedCollection = LoadSections(fileName)
		Dim sectionName As String

		_name = System.IO.Path.GetFileNameWithoutExtension(fileName)
		_fileName = fileName

		' Uses the GetKey overload without a default, so a file lacking the CONFIG section or the
		' DisplayName key throws MissingKeyInFile here. This guarantees that this file's own
		' CONFIG section exists for everything below.
		_displayName = GetKey(chipSections, _CONFIG_SECTION, _DISPLAYNAME_KEY)

		Dim keyValue As String

		'allow preconc reads
		keyValue = GetKey(chipSections, _CONFIG_SECTION, _ALLOWPRECONC_KEY, "True")
		' Only the first character decides: "no" becomes "NO" and gives False, "0" gives False,
		' while "Yes", "1", an empty value or any other text gives True.
		keyValue = keyValue.Trim().ToUpper()

		If keyValue.StartsWith("F") OrElse keyValue.StartsWith("N") OrElse keyValue.StartsWith("0") Then
			_allowPreConc = False
		Else
			_allowPreConc = True
		End If

		' The alias value is only a bare name; a value such as B in C:\chips\A.ChipType resolves
		' below to C:\chips\B.ChipType.
		Dim aliasFile As String = GetKey(chipSections, _CONFIG_SECTION, _ALIAS_KEY, "")
		Dim otherSections As New OrderedCollection()
		aliasFile = aliasFile.Trim()

		Try
			' Any failure while reading the alias, including one already raised by LoadSections,
			' is wrapped as FailedToLoadAliasFileData naming both the alias path and the referring
			' file.
			If aliasFile <> "" Then
				'If path info is missing from aliasFile then use same directory as this file
				aliasFile = System.IO.Path.GetDirectoryName(fileName) & System.IO.Path.DirectorySeparatorChar & aliasFile & System.IO.Path.GetExtension(fileName)
				_useAliasFileName = aliasFile
				otherSections = LoadSections(aliasFile)

				' Merging works per whole section, and only for names this file lacks. Because
				' DisplayName already forced this file's CONFIG section to exist, the alias's
				' CONFIG is never merged, so its other sections are what gets inherited.
				For Each sectionName In otherSections.Keys
					If Not chipSections.ContainsKey(sectionName) Then chipSections.Add(sectionName, otherSections(sectionName))
				Next

				_fileName = aliasFile
				GetKey(otherSections, _CONFIG_SECTION, _DEFAULT_METHOD_KEY, Nothing)
			End If
		Catch ex As Exception
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToLoadAliasFileData, _
												New String() {"AliasFile=" + aliasFile, "Referred from: " + fileName}, ex)
		End Try


		' This is a two-step lookup: first this file's value, then the alias's CONFIG with that
		' value as its default. If the alias sets the key, its value wins; with no alias,
		' otherSections is empty and the first value stands.
		keyValue = GetKey(chipSections, _CONFIG_SECTION, _DEFAULT_LIGANDCONTACTTIME_KEY, Nothing)
		keyValue = GetKey(otherSections, _CONFIG_SECTION, _DEFAULT_LIGANDCONTACTTIME_KEY, keyValue)

		' Contact time has no fallback, so it must appear in this file or its alias; aliasFile is
		' an empty string in the error when no alias was named.
		If keyValue Is Nothing Then
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.MissingDefaultContactTimeInChipFile, _
				New String() {fileName, aliasFile})
		Else
			' CInt throws on an empty or non-numeric value, such as a line reading
			' DefaultLigandContactTime= with nothing after it. That exception escapes the
			' constructor.
			_defaultLigandContactTime = CInt(keyValue)
		End If


		' Flow follows the same rule as contact time: the alias value overrides this file's value,
		' and a value missing from both files throws.
		keyValue = GetKey(chipSections, _CONFIG_SECTION, _DEFAULT_LIGANDFLOW_KEY, Nothing)
		keyValue = GetKey(otherSections, _CONFIG_SECTION, _DEFAULT_LIGANDFLOW_KEY, keyValue)

		If keyValue Is Nothing Then
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.MissingDefaultFlowInChipFile, _
				New String() {fileName, aliasFile})
		Else
			_defaultLigandFlow = CInt(keyValue)
		End If

		' Same override order as above, but seeded with 10000, so with no key in either file the
		' target level stays 10000.
		keyValue = GetKey(chipSections, _CONFIG_SECTION, _DEFAULT_TARGETLEVEL_KEY, _defaultTargetLevel.ToString)
		keyValue = GetKey(otherSections, _CONFIG_SECTION, _DEFAULT_TARGETLEVEL_KEY, keyValue)
		'We have default value, no need to test for nothing
		_defaultTargetLevel = CInt(keyValue)

		' From here on, keys are read from the merged sections only, so their values come from
		' this file's own CONFIG. CBool accepts True/False in any case or a number, and throws on
		' other text.
		keyValue = GetKey(chipSections, _CONFIG_SECTION, _USE_NICKEL_ACTIVATION_KEY, "False")
		_useNickelActivation = CBool(keyValue)

		keyValue = GetKey(chipSections, _CONFIG_SECTION, _USE_OLIGO_INJECTION_KEY, "False")
		_useOligoInjection = CBool(keyValue)

		'CONDITIONING

		keyValue = GetKey(chipSections, _CONFIG_SECTION, _HAS_CONDITIONING, "False")
		' Conditioning keys are optional: flags fall back to False, counts, times and rates to 0,
		' and names to an empty string.
		_hasConditioning = CBool(keyValue)

		keyValue = GetKey(chipSections, _CONFIG_SECTION, _CONDITIONING_DEFAULT_HAS_CONDITIONING, "False")
		_conditioningDefaultHasConditioinig = CBool(keyValue)

		keyValue = GetKey(chipSections, _CONFIG_SECTION, _CONDITIONING_ONLY_FOR_CAPTURE, "False")
		_conditioningOnlyForCapture = CBool(keyValue)

		keyValue = GetKey(chipSections, _CONFIG_SECTION, _CONDITIONING_NUMBER_OF_INJECTS, "0")
		' A value of 0 results both when the key is absent and when the file says 0; the two cases
		' cannot be told apart afterwards.
		_conditioningNumberOfInjects = CInt(keyValue)

		keyValue = GetKey(chipSections, _CONFIG_SECTION, _CONDITIONING_SOLUTION_NAME, "")
		_conditioningSolutionName = keyValue

		keyValue = GetKey(chipSections, _CONFIG_SECTION, _CONDITIONING_CONTACT_TIME, "0")
		_conditioningContactTime = CInt(keyValue)

		keyValue = GetKey(chipSections, _CONFIG_SECTION, _CONDITIONING_FLOW_RATE, "0")
		_conditioningFlowRate = CInt(keyValue)

		keyValue = GetKey(chipSections, _CONFIG_SECTION, _CONDITIONING_STABILIZATION_PERIOD, "0")
		_conditioningStabilizationPeriod = CInt(keyValue)

		keyValue = GetKey(chipSections, _CONFIG_SECTION, _CONDITIONING_USE_EXTRA_WASH, "False")
		_conditioningUseExtraWash = CBool(keyValue)

		keyValue = GetKey(chipSections, _CONFIG_SECTION, _CONDITIONING_EXTRA_WASH_SOLUTION, "")
		_conditioningExtraWashSolution = keyValue

		'_regenerationUseExtraWash
		keyValue = GetKey(chipSections, _CONFIG_SECTION, _REGENERATION_USE_EXTRA_WASH, "False")
		_regenerationUseExtraWash = CBool(keyValue)

		'_regenerationExtraWashSolution
		keyValue = GetKey(chipSections, _CONFIG_SECTION, _REGENERATION_EXTRA_WASH_SOLUTION, "")
		_regenerationExtraWashSolution = keyValue

		'_captureUseExtraWash
		keyValue = GetKey(chipSections, _CONFIG_SECTION, _CAPTURE_USE_EXTRA_WASH, "False")
		_captureUseExtraWash = CBool(keyValue)

		'_captureExtraWashSolution
		keyValue = GetKey(chipSections, _CONFIG_SECTION, _CAPTURE_EXTRA_WASH_SOLUTION, "")
		_captureExtraWashSolution = keyValue

		'_obsolete
		keyValue = GetKey(chipSections, _CONFIG_SECTION, _OBSOLETE_KEY, "False")
		_obsolete = CBool(keyValue)

		'_defaultNrOfLigandCaptureInjections
		keyValue = GetKey(chipSections, _CONFIG_SECTION, _DEFAULT_LIGANDCAPTURE_INJECTIONS, "0")
		_defaultNrOfLigandCaptureInjections = CInt(keyValue)

		'_defaultNrOfCaptureReagentInjections
		keyValue = GetKey(chipSections, _CONFIG_SECTION, _DEFAULT_CAPTUREREAGENT_INJECTIONS, "0")
		_defaultNrOfCaptureReagentInjections = CInt(keyValue)
		'_defaultNrOfRegenerationInjections
		keyValue = GetKey(chipSections, _CONFIG_SECTION, _DEFAULT_REGENERATION_INJECTIONS, "0")
		_defaultNrOfRegenerationInjections = CInt(keyValue)
		'_defaultNrOfNickelInjections
		keyValue = GetKey(chipSections, _CONFIG_SECTION, _DEFAULT_NICKEL_INJECTIONS, "0")
		_defaultNrOfNickelInjections = CInt(keyValue)
		'_defaultNrOfSampleInjections
		keyValue = GetKey(chipSections, _CONFIG_SECTION, _DEFAULT_SAMPLE_INJECTIONS, "0")
		_defaultNrOfSampleInjections = CInt(keyValue)
		'_defaultNrOfEnhancementInjections
		keyValue = GetKey(chipSections, _CONFIG_SECTION, _DEFAULT_ENHANCEMENT_INJECTIONS, "0")
		_defaultNrOfEnhancementInjections = CInt(keyValue)

		' Restores the original path so FileName reports the file the chip was created from, even
		' though the alias path was assigned during the merge.
		_fileName = fileName 'Reset to the original file name. The other named file only added sections to this one.

	End Sub

	''' <summary>
	''' Reads the .ChipType file contents, and returns it as an <see cref="OrderedCollection"/> of 
	''' sections and key/values. Just reads the contents into the collection, no additional
	''' parsing of keys and values. Checks for possible lines that should be ignored
	''' such as comments.
	''' </summary>
	''' <returns></returns>
	Public Function LoadSections(ByVal fileName As String) As OrderedCollection

		' Section names are compared case-insensitively, so [config] and [CONFIG] address the same
		' entry in later lookups.
		Dim result As New OrderedCollection(StringComparer.InvariantCultureIgnoreCase)

		Dim sectionName As String = Nothing
		Dim line As String
		Dim section As New System.Text.StringBuilder()

		Dim rdr As System.IO.StreamReader

		Try
			' Opening is kept outside the main Try so that the Finally which closes the reader
			' only runs once a reader actually exists; open failures become FailedToOpenChipFile.
			rdr = New System.IO.StreamReader(fileName, System.Text.Encoding.GetEncoding(1252))
		Catch ex As Exception
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToOpenChipFile, New String() {fileName}, ex)
		End Try

		' Reading stops when ReadLine returns Nothing at the end of the file; any failure in
		' between becomes FailedToReadChipFile and the reader is still closed.
		Try

			While True

				line = rdr.ReadLine()
				If line Is Nothing Then Exit While

				line = line.Trim()
				' A header closes the previous section, and that section's text is stored under
				' its name; lines before the first header have no section and are dropped.
				If line.StartsWith("[") Then
					'If we find a new section, store the old section unless it is the header itself
					If sectionName IsNot Nothing Then
						result.Add(sectionName, section.ToString())
					End If

					' Strips the opening bracket and an optional closing one, then trims, so "[
					' CONFIG ]" and "[CONFIG" both become CONFIG.
					sectionName = line.Substring(1)
					If sectionName.EndsWith("]") Then sectionName = sectionName.Substring(0, sectionName.Length - 1)
					sectionName = sectionName.Trim()
					section = New System.Text.StringBuilder()

				Else
					' Check for lines we don't want, (eg comment lines etc,...)
					If Not ((line.StartsWith(";")) OrElse (line.StartsWith("!"))) Then
						' Lines starting with ; or ! are treated as comments and skipped. Kept
						' lines are already trimmed and are joined with line feeds, so GetKey can
						' match them line by line.
						If Not sectionName Is Nothing Then
							section.Append(line)
							section.Append(vbLf)
						End If
					End If
				End If
			End While

			'Need to add the last section
			If Not sectionName Is Nothing Then
				' The final section has no following header to trigger its storage, so it is added
				' here after the loop.
				result.Add(sectionName, section.ToString())
			End If

		Catch ex As Exception
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.FailedToReadChipFile, New String() {fileName}, ex)
		Finally
			rdr.Close()
		End Try

		Return result
	End Function

	''' <summary>
	''' Strict lookup for mandatory keys: it delegates to the overload with a default and throws
	''' MissingKeyInFile, naming the current file, the [section] and the key, when nothing is found.
	''' </summary>
	Public Function GetKey(ByVal sectionCollection As OrderedCollection, ByVal sectionName As String, ByVal key As String) As String
		Dim value As String = GetKey(sectionCollection, sectionName, key, Nothing)
		If value Is Nothing Then
			Throw New ApplicationManagementException(ApplicationManagementExceptionType.MissingKeyInFile, _
				New String() {_fileName, "[" + sectionName + "]", key})
		End If
		Return value
	End Function

	''' <summary>
	''' A missing section yields defaultValue without a regex search, which is how an empty
	''' otherSections collection passes the previous value straight through.
	''' </summary>
	Public Function GetKey(ByVal sectionCollection As OrderedCollection, ByVal sectionName As String, ByVal key As String, ByVal defaultValue As String) As String
		If Not sectionCollection.ContainsKey(sectionName) Then Return defaultValue

		' The key is escaped and matched at a line start in multiline mode, so the first line of
		' the form key = value wins. For example, "DefaultLigandFlow = 10" yields "10", and "Key="
		' yields an empty string rather than the default.
		Dim m As System.Text.RegularExpressions.Match = _
			System.Text.RegularExpressions.Regex.Match(CStr(sectionCollection(sectionName)), _
				"^\s*" & System.Text.RegularExpressions.Regex.Escape(key) & "\s*=[ \t]*(?<value>.*)", _
				System.Text.RegularExpressions.RegexOptions.IgnoreCase Or _
				System.Text.RegularExpressions.RegexOptions.Multiline)

		' The value group stops at the end of the line; trailing spaces are already gone because
		' LoadSections trimmed each line.
		If m.Success Then
			Return m.Groups("value").ToString
		Else
			Return defaultValue
		End If
	End Function

	''' <summary>
	''' Returns the display name, so anything that prints or lists a Chip directly shows that name
	''' rather than the file-based Name.
	''' </summary>
	Public Overrides Function ToString() As String
		Return _displayName
	End Function


#End Region

End Class

''' <summary>
''' Represents a collection of <see cref="Chip"/>
''' </summary>
Public Class ChipCollection
	Implements IEnumerable

#Region "Variables"
	''' <summary>
	''' Chips are keyed by Chip.Name, the file name without extension, with case ignored; the
	''' maintenance chip is never stored here.
	''' </summary>
	Private _chips As New OrderedCollection(StringComparer.InvariantCultureIgnoreCase)
	''' <summary>
	''' Remains Nothing unless a file named Maintenance was loaded; the IsMantanenceChip checks rely
	''' on that.
	''' </summary>
	Private _maintenanceChip As Chip = Nothing
	Private _CHIP_FILE_EXTENSION As String = ".ChipType"
#End Region

#Region "Properties"
	''' <summary>
	''' Looks a chip up by its file-based name, matched without regard to case.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal chipName As String) As Chip
		Get
			Return CType(_chips.Item(chipName), Chip)
		End Get
	End Property


       ''' <summary>
       ''' Implement the item property- use in for each
       ''' </summary>
       ''' <param name="index">index</param>
       ''' <remarks>for use in foreach loops</remarks>
       Default Public ReadOnly Property Item(ByVal index As Integer) As Chip
           Get
               ' Positional access over the same collection, following the order in which chips
               ' were stored.
               Return CType(_chips.Item(index), Chip)
           End Get
       End Property

       Public ReadOnly Property MaintenanceChip() As Chip
           Get
               Return _maintenanceChip
           End Get
       End Property

       Public ReadOnly Property Count() As Integer
           Get
               Return _chips.Count
           End Get
       End Property

       ''' <summary>
       ''' Copies into a new array sized to Count; with no chips, the bound of -1 gives an empty
       ''' array.
       ''' </summary>
       Public ReadOnly Property Values() As Chip()
           Get
               Dim tmp(_chips.Count - 1) As Chip
               _chips.Values.CopyTo(tmp, 0)
               Return tmp
           End Get
       End Property

       Public ReadOnly Property Keys() As String()
           Get
               Dim tmp(_chips.Count - 1) As String
               _chips.Keys.CopyTo(tmp, 0)
               Return tmp
           End Get
       End Property

#End Region

#Region "Methods"

       ''' <summary>
       ''' The system folder is read before the IFC options folder. An exception outside the
       ''' per-file handling, such as a folder that cannot be listed, is shown and ends loading, so
       ''' a failure on the first folder skips the second.
       ''' </summary>
       Public Sub New()
           Try
               Dim im As InstrumentManagement.InstrumentManager = InstrumentManagement.InstrumentManager.Instance

               LoadChipsFromDirectory(im.PathToSystem)
               LoadChipsFromDirectory(im.PathToIFCOptions)

           Catch ex As Exception
               ControlSoftware.ShowExceptionMessage(ex)
           End Try
       End Sub

       Public Function ContainsChip(ByVal name As String) As Boolean
           Return _chips.ContainsKey(name)
       End Function

       ''' <summary>
       ''' Falls back to returning the given name unchanged when no chip has that name, so callers
       ''' always get text to display.
       ''' </summary>
       Public Function GetChipDisplayName(ByVal name As String) As String
           If _chips.ContainsKey(name) Then
               Return Item(name).DisplayName
           Else
               Return name
           End If
       End Function

       ''' <summary>
       ''' Performs a linear, case-insensitive scan that returns the first chip in enumeration order
       ''' with that display name, or Nothing. Display names are not checked for uniqueness
       ''' anywhere.
       ''' </summary>
       Public Function GetChipWithDisplayName(ByVal displayName As String) As Chip
           For Each candidate As Chip In _chips
               If String.Compare(candidate.DisplayName, displayName, True) = 0 Then
                   Return candidate
               End If
           Next
           Return Nothing
       End Function

       ''' <summary>
       ''' An empty string, not Nothing, signals that no chip has the given display name.
       ''' </summary>
       Public Function GetNameOfChipWithDisplayName(ByVal displayName As String) As String
           Dim foundChip As Chip = GetChipWithDisplayName(displayName)
           If foundChip Is Nothing Then
               Return ""
           End If
           Return foundChip.Name
       End Function

       ''' <summary>
       ''' Return true if it is a maintenance chip
       ''' </summary>
       ''' <param name="chipItem"></param>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Public Function IsMantanenceChip(ByVal chipItem As ChipInformation) As Boolean
           ' False whenever no maintenance chip was loaded or no item is given. Otherwise the chip
           ' name is compared to the maintenance chip's name using current-culture
           ' case-insensitive rules.
           If _maintenanceChip Is Nothing Then
               Return False
           End If

           If chipItem Is Nothing Then
               Return False
           End If

           Return (String.Equals(chipItem.ChipName, _maintenanceChip.Name, StringComparison.CurrentCultureIgnoreCase))
       End Function


       ''' <summary>
       ''' This is the string form of the check above; a null or empty name is never the maintenance
       ''' chip.
       ''' </summary>
       Public Function IsMantanenceChip(ByVal chipName As String) As Boolean
           If _maintenanceChip Is Nothing Then
               Return False
           End If

           If String.IsNullOrEmpty(chipName) Then
               Return False
           End If

           Return (String.Equals(chipName, _maintenanceChip.Name, StringComparison.CurrentCultureIgnoreCase))
       End Function


       ''' <summary>
       ''' Each file matching *.ChipType in the folder becomes one Chip, and its own try block means
       ''' a bad file is reported and skipped without stopping the rest.
       ''' </summary>
       Private Sub LoadChipsFromDirectory(ByVal folderName As String)
           Dim loadedChip As Chip
           For Each f As String In System.IO.Directory.GetFiles(folderName, "*" & _CHIP_FILE_EXTENSION)
               Try
                   loadedChip = New Chip(f)
                   ' A file whose name is Maintenance, in any case, is held only in
                   ' _maintenanceChip; when both folders contain one, the one loaded last is kept.
                   If String.Compare(loadedChip.Name, "Maintenance", True) = 0 Then
                       _maintenanceChip = loadedChip
                   Else
                       ' Stores the chip by assigning through the indexer under its name rather
                       ' than calling Add.
                       _chips.Item(loadedChip.Name) = loadedChip
                   End If
               Catch ex As Exception
                   ' Construction errors from Chip, such as missing keys, bad numbers or an
                   ' unreadable alias, are shown to the user here.
                   ControlSoftware.ShowExceptionMessage(ex)
               End Try
           Next
       End Sub

       ''' <summary>
       ''' Enumerates the underlying collection directly, which is what For Each over a
       ''' ChipCollection and GetChipWithDisplayName walk through.
       ''' </summary>
       Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
           Return _chips.GetEnumerator
       End Function

#End Region

End Class
