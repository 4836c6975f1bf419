#Region " Option Statements "

Option Strict On
Option Explicit On

#End Region

#Region " Imports Statements "

Imports System.Collections.Specialized
Imports Solrato.Data.ControlDataManagement
Imports Solrato.LogManagement
Imports Solrato.ExceptionManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Windows.Forms.RackTray

#End Region

''' <summary>
''' Contains and handles information and settings about a run.
''' </summary>
''' <remarks>Part of Workflow Data.</remarks>
Public Class RunSettings
	''' <summary>
	''' A constant to handle the status of a buffer that has no role in the run specified.
	''' </summary>
	''' <remarks></remarks>
	Public Const BUFFER_NOT_IN_USE As String = "Not in use"

#Region " Private Fields "

	''' <summary>
	''' The wizard owning this RunSettings object
	''' </summary>
	Private _ownedByWizard As IWizard

	''' <summary>
	''' The locked rack positions
	''' </summary>
	Private _lockedRacks(0 To 1) As Boolean
	''' <summary>
	''' Indexed by CInt(RackPosition). BagIO mixes index 0 with RackPosition.R1 and index 1
	''' with Rack2, so those members must convert to 0 and 1. Any other value throws
	''' IndexOutOfRangeException.
	''' </summary>
	Private _rackNames(0 To 1) As String
	''' <summary>
	''' The default rack positions
	''' </summary>
	Private _defaultRackNames(0 To 1) As String

	' True if at least some settings have been set by loading a template.
	Private _loadedFromTemplate As Boolean = False

	''' <summary>
	''' Clear does not reset this flag.
	''' </summary>
	Private _rackBaseIsPreparedForRun As Boolean = False

	''' <summary>
	''' Is Chip Name initialized
	''' </summary>
	Private _isRequiredChipNameInitialized As Boolean = False

	''' <summary>
	''' the required Chip
	''' </summary>
	''' <remarks></remarks>
	Private _requiredChipName As String

	'---- Settings POP
       Private _runGeneratesResultFile As Boolean
       Private _disableAutomaticMethodProcedures As Boolean

	' DataManager to be used by Prepare Run wizard
	Private _dataManager As DataManager = Nothing

	''' <summary>
	''' Should the result be appended to existing result file
	''' </summary>
	Private _appendRunToExistingResultFile As Boolean = Nothing

	''' <summary>
	''' Contains the data corresponding to the run setup
	''' </summary>
	Private _systemPreparation As SystemPreparation

	''' <summary>
	''' Disables the Start Run button in Prepare Run Wizard view
	''' </summary>
	Private _disableRunStart As Boolean

	''' <summary>
	''' Determines whether the "Prepare Run" step is shown in the Sales demo oder not.
	''' </summary>
	Private _showPrepareRunWizardStep As Boolean

	''' <summary>
	''' The StringDictionary field contains a bufferPosition/bufferName pair to those buffers which are included in a run.
	''' </summary>
	Private _bufferNames As StringDictionary

	''' <summary>
	''' Method run time estimation
	''' </summary>
	''' <remarks></remarks>
	Private _estimatedRunTime As String

	''' <summary>
	''' Buffer A, estimated volume consumption
	''' </summary>
	''' <remarks></remarks>
	Private _estimatedBufferAVolume As String

	''' <summary>
	''' Buffer B, estimated volume consumption
	''' </summary>
	''' <remarks></remarks>
	Private _estimatedBufferBVolume As String

	''' <summary>
	''' Buffer C, estimated volume consumption
	''' </summary>
	''' <remarks></remarks>
	Private _estimatedBufferCVolume As String

	''' <summary>
	''' Buffer D, estimated volume consumption
	''' </summary>
	''' <remarks></remarks>
	Private _estimatedBufferDVolume As String

	''' <summary>
	''' Determines whether the sample and reagent rack positions can be exchanged by user or only rackTypeX.
	''' </summary>
	''' <remarks></remarks>
	Private _lockPositions As Boolean

#End Region

#Region " Protected Properties "

	''' <summary>
	''' Gets or sets a value indicating whether any racks are locked
	''' </summary>
	Protected Property LockedRacks() As Boolean()
		Get
			' Returns the array itself, so callers can change lock flags directly. An assigned
			' array needs at least two elements, or IsRackLocked and BagIO go out of range.
			Return _lockedRacks
		End Get
		Set(ByVal value As Boolean())
			_lockedRacks = value
		End Set
	End Property

#End Region

#Region " Public Properties "

	''' <summary>
	''' Gets or sets a value indicating whether the Run button should be disabled or not
	''' </summary>
	''' <value></value>
	Public Property DisableRunStart() As Boolean
		Get
			Return _disableRunStart
		End Get
		Set(ByVal value As Boolean)
			_disableRunStart = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets a value indicating whether the automatic method procedures is
	''' disabled or not
	''' </summary>
	''' <value></value>
	Public Property DisableAutomaticMethodProcedures() As Boolean
		Get
			Return _disableAutomaticMethodProcedures
		End Get
		Set(ByVal value As Boolean)
			_disableAutomaticMethodProcedures = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets a value indicating whether a result file is generated or not
	''' </summary>
	''' <value></value>
	Public Property RunGeneratesResultFile() As Boolean
		Get
			Return _runGeneratesResultFile
		End Get
		Set(ByVal value As Boolean)
			_runGeneratesResultFile = value
		End Set
	End Property

	''' <summary>
	''' Determines whether the "Prepare Run" step is shown in the Sales demo oder not.<br></br>
	''' => <b>False</b>: "Prepare Run" is not shown (platform is ready already)<br></br>
	''' => <b>True</b>: "Prepare Run" is shown
	''' </summary>
	Public Property ShowPrepareRunWizardStep() As Boolean
		Get
			Return _showPrepareRunWizardStep
		End Get
		Set(ByVal value As Boolean)
			_showPrepareRunWizardStep = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the data manager which points to the destination data source.
	''' </summary>
	''' <value>The data manager.</value>
	Public Property DataManager() As DataManager
		Get
			Return _dataManager
		End Get
		Set(ByVal value As DataManager)
			_dataManager = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the wizard owning a RunSettingsobject.
	''' </summary>
	''' <value>The wizard owning a RunSettingsobject.</value>
	Public Property OwnedByWizard() As IWizard
		Get
			Return _ownedByWizard
		End Get
		Protected Set(ByVal value As IWizard)
			_ownedByWizard = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the name of a specific rack
	''' </summary>
	''' <param name="rackPosition">The rack position</param>
	''' <returns>The rack name of the rack that is located at the specified rack position.</returns>
	Default Public Property RackName(ByVal rackPosition As RackPosition) As String
		Get
			Return _rackNames(CInt(rackPosition))
		End Get
		Protected Set(ByVal value As String)
			_rackNames(CInt(rackPosition)) = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the default name of a specific rack
	''' </summary>
	''' <param name="rackPosition">The rack position</param>
	''' <returns>The default rack name of the rack that is located at the specified rack position.</returns>
	Public Property DefaultRackName(ByVal rackPosition As RackPosition) As String
		Get
			Return _defaultRackNames(CInt(rackPosition))
		End Get
		Set(ByVal value As String)
			_defaultRackNames(CInt(rackPosition)) = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the required chip name
	''' </summary>
	''' <value>As <em>String</em></value>
	''' <remarks></remarks>
	''' <exception cref="ApplicationManagementException">Thrown if chip name is invalid</exception>
	Public Property RequiredChipName() As String
		Get
			' Empty and Nothing both read as Nothing.
			If String.IsNullOrEmpty(_requiredChipName) Then
				Return Nothing
			Else
				Return _requiredChipName
			End If
		End Get
		Set(ByVal value As String)
			' Clearing the chip still counts as initialized, so IsRequiredChipNameDefined
			' becomes True even though no chip is set.
			If String.IsNullOrEmpty(value) Then
				_requiredChipName = Nothing
				_isRequiredChipNameInitialized = True
				Return
			End If

			' An unknown name throws before either field changes, so the previous chip and
			' flag stay as they were.
			If Not ApplicationManager.PossibleChips.ContainsChip(value) Then
				Throw New ApplicationManagementException(ApplicationManagementExceptionType.InvalidOrUnsupportedChipName, _
				  New String() {"name=" & value})
			End If
			_isRequiredChipNameInitialized = True
			_requiredChipName = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the flag wherther the chip name is initialised or not
	''' </summary>
	''' <value></value>
	''' <remarks>After loading a template, it is necessary to check wheter the intialisation has
	''' failed or probably been missing in the template. Reading this property allows to interprete
	''' the empty <b>RequiredChipName</b> as well as an inintialized one. In both cases, the default
	''' value must be applied.</remarks>
	Public Property IsRequiredChipNameDefined() As Boolean
		Get
			' Clear does not reset this flag, the chip name, the locked racks or
			' LoadedFromTemplate. These survive a reset.
			Return _isRequiredChipNameInitialized
		End Get
		Protected Set(ByVal value As Boolean)
			_isRequiredChipNameInitialized = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the System Preparation data
	''' </summary>
	Public Property SystemPreparation() As SystemPreparation
		Get
			Return _systemPreparation
		End Get
		Protected Set(ByVal value As SystemPreparation)
			_systemPreparation = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets whether the run is appended to an existing result file or not.
	''' </summary>
	''' <value></value>
	Public Property AppendRunToExistingResultFile() As Boolean
		Get
			Return _appendRunToExistingResultFile
		End Get
		Set(ByVal value As Boolean)
			_appendRunToExistingResultFile = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets a string dictionary of the buffer names
	''' </summary>
	''' <value></value>
	Public Property BufferNames() As StringDictionary
		Get
			Return _bufferNames
		End Get
		Protected Set(ByVal value As StringDictionary)
			_bufferNames = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the estimated runtime of the method
	''' </summary>
	Public Property EstimatedRunTime() As String
		Get
			Return _estimatedRunTime
		End Get
		Set(ByVal value As String)
			_estimatedRunTime = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the total amount of buffer A used during the method
	''' </summary>
	Public Property EstimatedBufferAVolume() As String
		Get
			Return _estimatedBufferAVolume
		End Get
		Set(ByVal value As String)
			_estimatedBufferAVolume = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the total amount of buffer B used during the method
	''' </summary>
	Public Property EstimatedBufferBVolume() As String
		Get
			Return _estimatedBufferBVolume
		End Get
		Set(ByVal value As String)
			_estimatedBufferBVolume = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the total amount of buffer C used during the method
	''' </summary>
	Public Property EstimatedBufferCVolume() As String
		Get
			Return _estimatedBufferCVolume
		End Get
		Set(ByVal value As String)
			_estimatedBufferCVolume = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the total amount of buffer D used during the method
	''' </summary>
	Public Property EstimatedBufferDVolume() As String
		Get
			Return _estimatedBufferDVolume
		End Get
		Set(ByVal value As String)
			_estimatedBufferDVolume = value
		End Set
	End Property

	''' <summary>
	''' If True, the runSettings are constructed from a template.
	''' </summary>
	Public Property LoadedFromTemplate() As Boolean
		Get
			Return _loadedFromTemplate
		End Get
		Protected Set(ByVal value As Boolean)
			_loadedFromTemplate = value
		End Set
	End Property

	''' <summary>
	''' Lock Rack positions
	''' </summary>
	Public Property LockPositions() As Boolean
		Get
			Return _lockPositions
		End Get
		Set(ByVal value As Boolean)
			_lockPositions = value
		End Set
	End Property

#End Region

#Region " Friend Properties "

	''' <summary>
	''' Indicates whether the runSettings have been updated and rackBase is prepared for run.
	''' </summary>
	Friend Property RackBaseIsPreparedForRun() As Boolean
		Get
			Return _rackBaseIsPreparedForRun
		End Get
		Set(ByVal value As Boolean)
			_rackBaseIsPreparedForRun = value
		End Set
	End Property

#End Region

#Region " Constructor "

	''' <summary>
	''' Constructs a RunSettings instance.
	''' </summary>
	''' <param name="ownedByWizard">The wizard that contains this runsettings object.</param>
	Public Sub New(ByVal ownedByWizard As IWizard)
		_ownedByWizard = ownedByWizard
		' Clear needs InstrumentManager.Instance and its configuration. Only the GetRack calls
		' are guarded, so a failure while reading SupportedRacks escapes from this
		' constructor.
		Clear()
	End Sub

#End Region

#Region " Public Methods "

	''' <summary>
	''' Resets all runSettings to default values.
	''' </summary>
	Public Sub [Clear]()
		'
		' RackNames
		'
		_defaultRackNames(0) = "MICROPLATE96"
		_defaultRackNames(1) = "REAGENT"

		_rackNames(0) = _defaultRackNames(0)
		_rackNames(1) = _defaultRackNames(1)

           Dim rack1 As Rack
           Try
               ' An exception from GetRack is treated the same as a rack that is not found.
               rack1 = InstrumentManager.Instance.InstrumentConfiguration.GetRack(_rackNames(0))
           Catch
               rack1 = Nothing
           End Try
           ' The first matching rack in SupportedRacks order is taken. If none has RackType2, the
           ' unsupported default name stays. _defaultRackNames is not changed, so template
           ' loading can still fall back to the unsupported default.
           If rack1 Is Nothing Then ' required rack is not supported, select random available rack with rackType2
               For Each rack1 In InstrumentManager.Instance.InstrumentConfiguration.SupportedRacks
                   If rack1.RackType = RackType.Sample Then
                       _rackNames(0) = rack1.ShortName
                       Exit For
                   End If
               Next
           End If
           Dim rack2 As Rack
           Try
               rack2 = InstrumentManager.Instance.InstrumentConfiguration.GetRack(_rackNames(1))
           Catch
               rack2 = Nothing
           End Try
           ' Same rule as above for position 1, but with RackType1.
           If rack2 Is Nothing Then ' required rack is not supported, select random available rack with rackType1
               For Each rack2 In InstrumentManager.Instance.InstrumentConfiguration.SupportedRacks
                   If rack2.RackType = RackType.Reagent Then
                       _rackNames(1) = rack2.ShortName
                       Exit For
                   End If
               Next
           End If

		'
		' POP
		'
		_showPrepareRunWizardStep = True
		_disableRunStart = False
           _disableAutomaticMethodProcedures = False
           _runGeneratesResultFile = True
           _appendRunToExistingResultFile = False

		'
		' Prepare for run
		'
		_systemPreparation = New SystemPreparation()
		' A new dictionary drops all buffer entries. StringDictionary keys are
		' case-insensitive.
		_bufferNames = New StringDictionary

		' Set through the properties, so any logic added to those setters also runs on reset.
		EstimatedRunTime = Nothing
		EstimatedBufferAVolume = Nothing
		EstimatedBufferBVolume = Nothing
		EstimatedBufferCVolume = Nothing
		EstimatedBufferDVolume = Nothing

		' Lock positions
		_lockPositions = False
	End Sub

	''' <summary>
	''' Locks or unlocks a rack position, so that another rack can not be setup at this position.
	''' </summary>
	''' <param name="rackPosition">The rack position which should be locked or unlocked.</param>
	''' <param name="lock">If True, the positions is locked. If False, the position is unlocked.</param>
	''' <param name="rackName">The name of that rack that is placed at the specified rack position.</param>
	Public Sub LockRack(ByVal rackPosition As RackPosition, ByVal lock As Boolean, ByVal rackName As String)
		' The name is stored even when unlocking, so unlocking also replaces the rack at that
		' position.
		_lockedRacks(CInt(rackPosition)) = lock
		_rackNames(CInt(rackPosition)) = rackName
	End Sub

	''' <summary>
	''' Determines whether a rack position is locked or not.
	''' </summary>
	''' <param name="rackPosition">The rack position.</param>
	''' <returns>True, if the rack position is locked. False, if the rack position is not locked.</returns>
	Public Function IsRackLocked(ByVal rackPosition As RackPosition) As Boolean
		Return _lockedRacks(CInt(rackPosition))
	End Function

	''' <summary>
	''' Loads racks from the specified template
	''' </summary>
	Public Sub LoadRacksFromTemplate(ByVal wizardService As WizardService)
		BagIO(wizardService.PropertyBags, BagIODirection.FromBag)
	End Sub

	''' <summary>
	''' Saves racks in the specified template
	''' </summary>
	Public Sub SaveRacksInTemplate(ByVal wizardService As WizardService)
		BagIO(wizardService.PropertyBags, BagIODirection.ToBag)
	End Sub

	''' <summary>
	''' Specifies that a buffer is in use.
	''' </summary>
	''' <param name="bufferPos">The buffer position of the buffer to use.</param>
	''' <param name="bufferName">The buffer name of the buffer to use.</param>
	''' <remarks>A former entry for the buffer position is removed. If the buffer name is not empty,
	''' it is stored for the buffer position.</remarks>
	Public Sub SpecifyBufferInUse(ByVal bufferPos As BufferPosition, ByVal bufferName As String)
		' Removing first lets Add below succeed, since StringDictionary.Add throws on an
		' existing key.
		If _bufferNames.ContainsKey(bufferPos.ToString) Then
			_bufferNames.Remove(bufferPos.ToString)
		End If
		' bufferName must not be Nothing. An empty string leaves the position without an
		' entry, which displays as not in use.
		If Not (bufferName.Equals("")) Then
			_bufferNames.Add(bufferPos.ToString, bufferName)
		End If
	End Sub

	''' <summary>
	''' Gets the buffer name to show for a buffer position.
	''' </summary>
	''' <param name="bufferPos"></param>
	''' <returns>bufferName or its placeholder for use in runSettingsTable. It enables to combine running&amp;standby buffers into buffer A</returns>
	''' <remarks></remarks>
	Public Function GetBufferNameForDisplay(ByVal bufferPos As BufferPosition) As String
		Dim bufferNameForDisplay As String = Nothing
		Select Case bufferPos
			Case BufferPosition.A 'BufferPosition.Running, BufferPosition.Standby present the same as BufferPos.A
				' With no buffers specified at all, A shows "Running buffer". With some
				' buffers but none at A, it shows "Standby buffer".
				If BufferNames.Count = 0 Then
					bufferNameForDisplay = "Running buffer"
				Else
					If BufferNames.ContainsKey(BufferPosition.A.ToString) Then
						bufferNameForDisplay = BufferNames(BufferPosition.A.ToString)
					Else
						bufferNameForDisplay = "Standby buffer"
					End If
				End If

			Case BufferPosition.B, BufferPosition.C, BufferPosition.D
				If BufferNames.ContainsKey(bufferPos.ToString) Then
					bufferNameForDisplay = BufferNames(bufferPos.ToString)
				Else
					bufferNameForDisplay = BUFFER_NOT_IN_USE
				End If
		End Select
		Return bufferNameForDisplay
	End Function

	''' <summary>
	''' Sets or gets all properties concerning the racks that are locked or unlocked.
	''' </summary>
	''' <param name="template">The template which is used as source or destination for data transfer.</param>
	''' <param name="direction">The direction of data transfer: either FromBag or ToBag</param>
	''' <param name="setDefaultOnly">If True, the rack names are not taken from the template. If False, all values are transfered.</param>
	''' <returns>True, if the template already contained the racks section. Otherwise False.</returns>
	''' <remarks>The "_BufferPosition" property is not processed here.</remarks>
	Friend Function BagIO(ByVal template As XmlBagCollection, _
	  ByVal direction As BagIODirection, _
	  Optional ByVal setDefaultOnly As Boolean = False) As Boolean


		' Checked before GetOrCreateXmlBag, so the result reflects the template as passed in,
		' not a bag that call may create.
		Dim returnValue As Boolean = template.ContainsBag("_Racks")
		Dim block As XmlBag = template.GetOrCreateXmlBag("_Racks")

		If direction = BagIODirection.ToBag Then
			' Only the names and LockPositions are written. The per-position lock flags are
			' not stored in the template.
			block.SetString("_Rack1", _rackNames(CInt(RackPosition.R1)))
			block.SetString("_Rack2", _rackNames(CInt(RackPosition.R2)))
			block.SetBoolean("_LockPositions", _lockPositions)
		Else
			' For a locked position, or when setDefaultOnly is set, the value read is not
			' assigned to _rackNames. Only the Else branch replaces the name.
			If _lockedRacks(0) OrElse setDefaultOnly Then
				block.GetString("_Rack1", _rackNames(CInt(RackPosition.R1)))
			Else
				' If the template has no _Rack1 entry, the default rack name is used, not the
				' supported substitute chosen in Clear.
				_rackNames(0) = block.GetString("_Rack1", _defaultRackNames(CInt(RackPosition.R1)))
			End If
			If _lockedRacks(1) OrElse setDefaultOnly Then
				block.GetString("_Rack2", _rackNames(CInt(RackPosition.R2)))
			Else
				_rackNames(1) = block.GetString("_Rack2", _defaultRackNames(CInt(RackPosition.R2)))
			End If
			' Read even when setDefaultOnly is set. A missing entry gives False.
			_lockPositions = block.GetBoolean("_LockPositions", False)
			' Only a full load marks the settings as loaded from a template. Nothing here sets
			' the flag back to False.
			If Not setDefaultOnly Then
				_loadedFromTemplate = True
			End If
		End If

		Return returnValue
	End Function

	''' <summary>
	''' Save racks in Template
	''' </summary>
	Friend Sub SaveRacks(ByVal template As XmlBagCollection, ByVal rackNameR1 As String, ByVal rackNameR2 As String)
		' The names are replaced without checking the lock flags, then written to the
		' template.
		_rackNames(0) = rackNameR1
		_rackNames(1) = rackNameR2
		BagIO(template, BagIODirection.ToBag)
	End Sub

#End Region

End Class
