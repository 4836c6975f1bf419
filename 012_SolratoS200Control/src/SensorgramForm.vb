' Declares the private state and the designer-bound controls of a sensorgram window form derived
' from System.Windows.Forms.Form. The declarations carry no logic. Two DataManager references are
' declared WithEvents, so the class can handle their events through Handles clauses. Several
' fields are Shared, so each of those holds one value for every open instance of the form.
Imports Solrato.Data.ControlDataManagement

Partial Public Class SensorgramForm
    Inherits System.Windows.Forms.Form


#Region "Private members"

    ''' <summary>
    ''' Declared WithEvents, so handlers marked Handles _data.SomeEvent are attached and detached
    ''' automatically whenever this field is reassigned. Assigning Nothing drops those
    ''' subscriptions.
    ''' </summary>
    Private WithEvents _data As DataManager

    Private _updatingUserInterface As Boolean

    Private _activeCycleWindow As WindowItem
    Private _activeCurve As CurveItem

    Private _overlayMode As SensorgramOverlayMode

    Private _lastUserActivatedCurve As CurveItem

    Private _graphHeightPercent As Single
    Private _reportPointTableWidthPercent As Single

    Private _sizeInitializationPending As Boolean

    Private _thisMdiFormIsActive As Boolean

    Private _closeWithoutQuestions As Boolean
    Private _closed As Boolean

    ''' <summary>
    ''' An untyped ArrayList, so elements come back as Object and need a cast on retrieval. The
    ''' declaration places no constraint on what is stored.
    ''' </summary>
    Private _sensorgramArray As ArrayList
    Private _referenceLine As ReferenceLine

    Private _allowEditResultsDuringRun As Boolean

    Private _eventMarkerVirtualScaleId As Integer
    Private _eventMarkerCurveId As Integer
    Private _eventLabels As ArrayList

    Private _printingEventMarkerVirtualScaleId As Integer

    Private _createdByMethodOrTemplate As CreatedFromMethodOrTemplate

    Private _windowIdDuringRun As Integer
    ''' <summary>
    ''' Shared arrays, so there is a single copy of each for all instances of the form. Both are
    ''' Nothing until something assigns them.
    ''' </summary>
    Private Shared _reportPointNames_st As String()
    Private Shared _reportPointNameResourceIds_st As StringTable.StringResourceId()

    ''' <summary>
    ''' A compile-time constant; the value 0.0 is substituted at each place it is used.
    ''' </summary>
    Const _EVENTMARKER_Y_COORDINATE As Double = 0.0

    ''' <summary>
    ''' Shared collections. A StringCollection keeps insertion order and allows duplicates. A
    ''' StringDictionary treats keys case-insensitively and stores them in lowercase.
    ''' </summary>
    Private Shared _excludedKeywords As System.Collections.Specialized.StringCollection
    Private Shared _renamedKeywords As System.Collections.Specialized.StringDictionary

    ''' <summary>
    ''' A second WithEvents DataManager. Its events are wired separately from those of _data,
    ''' because each Handles clause names the field it listens to.
    ''' </summary>
    Private WithEvents _runDataManager As DataManager

    Private WithEvents _fileSeparatorBeforePropertiesMenuItem As ToolStripSeparator
    Friend WithEvents MenuItem1 As ToolStripSeparator
    Friend WithEvents MenuItem2 As ToolStripSeparator
    Friend WithEvents MenuItem6 As ToolStripSeparator
    Friend WithEvents MenuItem3 As ToolStripSeparator
    Friend WithEvents _separatorAfterWizardResultsMenuItem As ToolStripSeparator
    Friend WithEvents _toolStrip As ToolStrip
    Friend WithEvents ToolStripLabel1 As ToolStripLabel
    Friend WithEvents _cycleToolStripComboBox As ToolStripComboBox
    Friend WithEvents ToolStripLabel2 As ToolStripLabel
    Friend WithEvents _toolStripCurveComboBox As ToolStripCurveCombobox
    Friend WithEvents _eventLogToolStripButton As ToolStripButton
    Friend WithEvents _toolbarEventLogImageList As ImageList
    Friend WithEvents _resultFileBioconfMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents _viewCurrentToolResultToolStripMenuItem As ToolStripMenuItem

    ''' <summary>
    ''' Shared, unlike the per-instance _overlayMode field, so one value is visible to every
    ''' instance of the form.
    ''' </summary>
    Private Shared _overlayMode_st As SensorgramOverlayMode

    ''' <summary>
    ''' Designer container; components added to it are disposed when the container itself is
    ''' disposed.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents _sensorgramPanel As Panel
    Friend WithEvents _viewPopupMenuItem As ToolStripMenuItem
    Friend WithEvents _sensorgramMarkersMenuItem As ToolStripMenuItem
    Friend WithEvents _scaleMenuItem As ToolStripMenuItem
    Friend WithEvents _adjustScaleMenuItem As ToolStripMenuItem
    Friend WithEvents _unzoomMenuItem As ToolStripMenuItem
    Friend WithEvents _referenceLineMenuItem As ToolStripMenuItem
    Friend WithEvents _baselineMenuItem As ToolStripMenuItem
    Friend WithEvents _showOnlyCurrentCurveMenuItem As ToolStripMenuItem
    Friend WithEvents _showCurvesOfSameTypeMenuItem As ToolStripMenuItem
    Friend WithEvents _showAllCurvesMenuItem As ToolStripMenuItem
    Friend WithEvents _wizardTemplateMenuItem As ToolStripMenuItem
    Friend WithEvents _servicePopupMenuItem As ToolStripMenuItem
    Friend WithEvents _resultFileEnvironmentMenuItem As ToolStripMenuItem
    Friend WithEvents _wizardMDLMethodMenuItem As ToolStripMenuItem
    Friend WithEvents _mdlMethodMenuItem As ToolStripMenuItem
    Friend WithEvents _methodMenuItem As ToolStripMenuItem
    Friend WithEvents _titleMenuItem As ToolStripMenuItem
    Friend WithEvents _lockScaleCheckBox As CheckBox
    Friend WithEvents _dumpDataMenuItem As ToolStripMenuItem
    Friend WithEvents _viewResultFileDipsMenuItem As ToolStripMenuItem
    ''' <summary>
    ''' Two separate timers, so keyword updates and report point updates can be scheduled and
    ''' stopped independently of each other.
    ''' </summary>
    Friend WithEvents _delayedKeywordUpdateTimer As Timer
    Friend WithEvents _delayedReportPointUpdateTimer As Timer

#End Region

End Class
