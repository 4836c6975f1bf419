Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports Solrato.Framework.Common
Imports System.ComponentModel

''' <summary>
''' This is the actual Rack Tray control that draws racks and vials
''' It is able to set up to two racks which can be either sample or 
''' reagent racks.
''' </summary>
<LicenseProvider(GetType(SolratoLicenseProvider))> _
Partial Public Class RackTray : Inherits System.Windows.Forms.Control



#Region "Members/Constructors/Destructors"


    Private _license As License = Nothing

    Protected myRackTrayType As RackTrayTypes
    Private _centiMillimeterRectangle As Rectangle
    Private _reservedReagentRackTitleHeight As Integer
    Private _reservedSampleRackTitleHeight As Integer

    Protected mySelectedVial As Vial
    Protected mySelectedVials As SelectedVials
    Protected myPressedVial As Vial
    ''' <summary>
    ''' True from a left-button press on a vial until the matching release.
    ''' </summary>
    Protected myMovingVial As Boolean
    Protected myAutomaticDrapAndDrop As Boolean
    Protected myAllowDragAndDropVialSwapping As Boolean
    Protected myHideSelection As Boolean
    Protected myDragAndDropSourceVial As Vial
    ''' <summary>
    ''' Nothing means no cursor change is pending restoration.
    ''' </summary>
    Protected myOriginalCursor As Cursor
    ''' <summary>
    ''' Nothing means the combined vial list has to be rebuilt.
    ''' </summary>
    Protected myVialArray As ArrayList
    Protected myVials As Vials
    Protected myHideLabels As Boolean
    Protected myRedrawDisabled As Boolean
    Protected myRnableVialVolumeOveruseProtection As Boolean
    ''' <summary>
    ''' Set after a failed paint so that further failures are not reported again; cleared by the
    ''' next successful paint.
    ''' </summary>
    Protected myExceptionOnLastPaint As Boolean
    Protected myHighlight As Boolean

    Protected myReagentStationRack As Rack
    Protected myReagentRack As Rack
    Protected mySampleRack As Rack

    'Hardcoded dimensions
    Private Const _marginal As Integer = 4  'pixels

    Private _TRAY_WIDTH As Integer
    Private _RACK_SPACING As Integer
    Private _S51REAGENTSTATION_SIZE As Size
    Private _A100REAGENTSTATION_SIZE As Size
    Private _REAGENTRACK_SIZE As Size
    Private _SAMPLERACK_SIZE As Size
    Private _SAMPLEANDREAGENTRACK_SIZE As Size

    ''' <summary>
    ''' This events are used to notify the users
    ''' </summary>
    ''' <remarks></remarks>
    Public Event Exception(ByVal sender As Object, ByVal e As ExceptionEventArgs)
    Public Event VialClick(ByVal sender As Object, ByVal e As VialClickEventArgs)
    Public Event BeforeMouseAction(ByVal sender As Object, ByVal e As BeforeMouseActionEventArgs)
    Public Event VialDropRejected(ByVal sender As Object, ByVal e As VialDropRejectedEventArgs)
    Public Event VialDropCompleted(ByVal sender As Object, ByVal e As VialDropCompletedEventArgs)
    Public Event SelectedVialChanged(ByVal sender As Object, ByVal e As SelectedVialChangedEventArgs)
    Public Event SampleRackVisibleChanged(ByVal sender As Object, ByVal e As RackVisibleChangedEventArgs)

    Public Sub New()
        MyBase.New()
        ' Physical sizes in hundredths of a millimetre: a plate-sized sample rack below a
        ' reagent rack, with the reagent station on top where the tray type has one.
        _TRAY_WIDTH = 12800
        _RACK_SPACING = 400
        _S51REAGENTSTATION_SIZE = New Size(_TRAY_WIDTH, 2400)
        _A100REAGENTSTATION_SIZE = New Size(_TRAY_WIDTH, 2400)
        _REAGENTRACK_SIZE = New Size(_TRAY_WIDTH, 4300)
        _SAMPLERACK_SIZE = New Size(_TRAY_WIDTH, 8600)
        _SAMPLEANDREAGENTRACK_SIZE = New Size(_TRAY_WIDTH, _REAGENTRACK_SIZE.Height + _SAMPLERACK_SIZE.Height)
        mySelectedVials = New SelectedVials(Me)
        LayoutRackTray(RackTrayTypes.SolratoS51RackTray)
    End Sub

    ''' <summary>
    ''' Places empty racks of the types that the tray type holds, top to bottom: station,
    ''' reagent rack, sample rack. A circular tray holds the circular sample rack and its
    ''' reagent station on one circle.
    ''' </summary>
    Private Sub LayoutRackTray(ByVal rackTrayType As RackTrayTypes)
        myRackTrayType = rackTrayType
        Dim stationType As RackType = RackType.S51ReagentStation
        Dim stationSize As Size = _S51REAGENTSTATION_SIZE
        Dim sampleType As RackType = RackType.Sample
        Dim sampleSize As Size = _SAMPLERACK_SIZE
        Dim y As Integer = 0
        Select Case rackTrayType
            Case RackTrayTypes.SolratoA100RackTray
                stationType = RackType.A100ReagentStation
                stationSize = _A100REAGENTSTATION_SIZE
            Case RackTrayTypes.CircularRackTray
                stationType = RackType.CircularReagentStation
                sampleType = RackType.CircularSampleRack
                stationSize = New Size(_TRAY_WIDTH, _TRAY_WIDTH)
                sampleSize = stationSize
        End Select
        Dim station As New Rack(stationType, New Rectangle(New Point(0, 0), stationSize))
        If rackTrayType = RackTrayTypes.SolratoS51RackTray Or rackTrayType = RackTrayTypes.SolratoA100RackTray Then y = stationSize.Height + _RACK_SPACING
        Dim reagent As New Rack(RackType.Reagent, New Rectangle(New Point(0, y), _REAGENTRACK_SIZE))
        If rackTrayType <> RackTrayTypes.SampleRackOnly And rackTrayType <> RackTrayTypes.CircularRackTray Then y += _REAGENTRACK_SIZE.Height
        Dim sample As New Rack(sampleType, New Rectangle(New Point(0, y), sampleSize))
        If rackTrayType <> RackTrayTypes.ReagentRackOnly Then y += sampleSize.Height
        If rackTrayType = RackTrayTypes.CircularRackTray Then y = sampleSize.Height

        _centiMillimeterRectangle = New Rectangle(0, 0, _TRAY_WIDTH, y)
        myReagentStationRack = ReplaceRack(myReagentStationRack, station.CreateEmptyPlaceholder)
        myReagentRack = ReplaceRack(myReagentRack, reagent.CreateEmptyPlaceholder)
        mySampleRack = ReplaceRack(mySampleRack, sample.CreateEmptyPlaceholder)
        mySelectedVial = Nothing
        mySelectedVials.Clear()
        myVialArray = Nothing
        InvalidateRackTray()
    End Sub

    Private Function ReplaceRack(ByVal originalRack As Rack, ByVal newRack As Rack) As Rack
        ChangeRack(originalRack, newRack, True)
        Return newRack
    End Function

#End Region

#Region " Properties "


    ''' <summary>
    ''' Gets the RackTrayType which is used to define the rack layout and behaviour
    ''' </summary>
    ''' <remarks>Only SetRacks may change the setting</remarks>
    <Description("Defines the rack layout and behaviour"), _
    Browsable(True), _
    Category("Appearance"), _
    DefaultValue(1)>
    Public Overridable Property RackTrayType() As RackTrayTypes
        Get
            Return myRackTrayType
        End Get
        Set(ByVal value As RackTrayTypes)
            If value <> myRackTrayType Then LayoutRackTray(value)
        End Set
    End Property

    ''' <summary>
    ''' Reagent Station Rack that is attached to the control
    ''' </summary>
    ''' <remarks>The reagent station rack is only visible of the RackTrayType 
    ''' <![CDATA[<> NoReagentStation (1), SampleRackOnly (8), ReagentRackOnly (9)]]>
    ''' This settings must be changed with the SetRacks methode.
    ''' </remarks>
    <Category("RunTime")> _
  Public Overridable Property ReagentStationRack() As Rack
        Get
            If myReagentStationRack.IsEmptyPlaceholder Then Return Nothing
            Return myReagentStationRack
        End Get
        Set(ByVal Value As Rack)
            'Mark Rack Tray as running 
            If Value Is Nothing Then
                ' The setters never store Nothing. Nothing is turned into an empty placeholder
                ' of the current type, so internal code can use the field without a null
                ' check, and the getter maps the placeholder back to Nothing.
                Value = myReagentStationRack.CreateEmptyPlaceholder
            ElseIf Value.IsEmpty And Value.RackType = RackType.Unknown Then
                ' An empty rack of Unknown type takes on the current type here, so it passes
                ' the type check below.
                Value.UpdateEmptyRackToType(myReagentStationRack)
            End If

            If Not Value.IsEmpty Then
                If myRackTrayType = RackTrayTypes.NoReagentStation Or _
                myRackTrayType = RackTrayTypes.SampleRackOnly Or _
                myRackTrayType = RackTrayTypes.ReagentRackOnly Then
                    Throw New RackTrayException(RackTrayExceptionType.NoReagentRackAllowed)
                End If
            End If

            ' The station slot only accepts the rack type it already holds. An empty
            ' placeholder is allowed in every layout.
            If Value.RackType <> myReagentStationRack.RackType Then
                Throw New RackTrayException(RackTrayExceptionType.RackTypeMismatch)
            End If
            ' ChangeRack reads the placement of the rack still held in the field and copies it
            ' to the new rack, so it must run before the field is overwritten.
            ChangeRack(myReagentStationRack, Value)
            myReagentStationRack = Value
            InvalidateRack(Value.RackType)
        End Set
    End Property

    ''' <summary>
    ''' Reagent Rack that is attached to the control
    ''' </summary>
    ''' <remarks>ReagentRack is the only rack that is visible in if the 
    ''' RackTrayType is ReagentRackOnly (or CircularRackTray) and at least one rack must be set. 
    ''' <br>For all other cases the combined rack is always visible and set in the SediRack</br>
    ''' This settings must be changed with the SetRacks methode.
    ''' </remarks>
  <Category("RunTime")> _
  Public Overridable Property ReagentRack() As Rack
        Get
            If myReagentRack.IsEmptyPlaceholder Then Return Nothing
            Return myReagentRack
        End Get
        Set(ByVal Value As Rack)
            If Value Is Nothing Then
                Value = myReagentRack.CreateEmptyPlaceholder
            ElseIf Value.IsEmpty And Value.RackType = RackType.Unknown Then
                Value.UpdateEmptyRackToType(myReagentRack)
            End If

            If myRackTrayType = RackTrayTypes.SampleRackOnly Or myRackTrayType = RackTrayTypes.CircularRackTray Then
                If Not Value.IsEmpty OrElse Value.RackType <> RackType.Reagent Then
                    Throw New RackTrayException(RackTrayExceptionType.NoReagentRackAllowed)
                End If
            End If

            ' Only Reagent or combined SampleAndReagent racks fit the reagent slot; sample and
            ' station types are rejected.
            If Value.RackType <> RackType.Reagent And Value.RackType <> RackType.SampleAndReagent Then
                Throw New RackTrayException(RackTrayExceptionType.RackTypeMismatch)
            End If

            ' Replacing a rack with one of the same type keeps the current size and origin and
            ' redraws only that rack. A change of type resizes the rack and redraws the whole
            ' tray.
            If Value.RackType = myReagentRack.RackType Then
                ChangeRack(myReagentRack, Value)
                myReagentRack = Value
                InvalidateRack(RackType.Reagent)
            ElseIf Value.RackType = RackType.SampleAndReagent Then
                ' This must run while the reagent slot still holds the old rack, because the
                ' SampleRack setter throws once myReagentRack is SampleAndReagent; it swaps in
                ' an empty rack of the current sample type so the sample slot stops being
                ' drawn.
                SampleRack = New Rack(mySampleRack.RackType)
                ChangeRack(myReagentRack, Value)
                myReagentRack = Value
                Value.SetRackSize(_SAMPLEANDREAGENTRACK_SIZE)
                ' The origin is the centre of the sample half. For example, a combined width
                ' of 1000, a reagent height of 400 and a sample height of 600 give (500, 400 +
                ' 600 \ 2) = (500, 700); "\" binds tighter than "+".
                Value.SetRackOrigoOffset(_SAMPLEANDREAGENTRACK_SIZE.Width \ 2, _REAGENTRACK_SIZE.Height + _SAMPLERACK_SIZE.Height \ 2)
                RaiseEvent SampleRackVisibleChanged(Me, New RackVisibleChangedEventArgs(False))
                InvalidateRackTray()
            Else
                ChangeRack(myReagentRack, Value)
                myReagentRack = Value
                Value.SetRackSize(_REAGENTRACK_SIZE)
                Value.SetRackOrigoOffset(_REAGENTRACK_SIZE.Width \ 2, _REAGENTRACK_SIZE.Height \ 2)
                RaiseEvent SampleRackVisibleChanged(Me, New RackVisibleChangedEventArgs(True))
                InvalidateRackTray()
            End If

        End Set
    End Property

    ''' <summary>
  ''' Sample Rack that is attached to the control
  ''' </summary>
    ''' <remarks>SampleRack is visible if the RackTrayType 
    ''' <![CDATA[<> ReagentRackOnly (9) and ReagentRack contains a SampleAndReagentRack AND cannot be set via this property]]>
    ''' <br>SampleRack (if necessary) is always visible and set in the SampleRack</br>
    ''' This settings must be changed with the SetRacks methode</remarks>
  <Category("RunTime")> _
    Public Overridable Property SampleRack() As Rack
        Get
            If mySampleRack.IsEmptyPlaceholder Then Return Nothing
            Return mySampleRack
        End Get
        Set(ByVal Value As Rack)
            If Value Is Nothing Then
                Value = mySampleRack.CreateEmptyPlaceholder
            ElseIf Value.IsEmpty And Value.RackType = RackType.Unknown Then
                Value.UpdateEmptyRackToType(mySampleRack)
            End If

            ' In ReagentRackOnly only an empty rack passes; an empty rack still has to match
            ' the current sample type.
            If myRackTrayType = RackTrayTypes.ReagentRackOnly Then
                If Not Value.IsEmpty Then
                    Throw New RackTrayException(RackTrayExceptionType.NoSampleRackAllowed)
                End If
            End If

            If Value.RackType <> mySampleRack.RackType Then
                Throw New RackTrayException(RackTrayExceptionType.RackTypeMismatch)
            End If

            ' While a combined rack fills the reagent slot, the sample slot cannot be set at
            ' all, not even to empty. Use ReagentRack or SetRacks to leave combined mode
            ' first.
            If myReagentRack.RackType = RackType.SampleAndReagent Then
                Throw New RackTrayException(RackTrayExceptionType.SampleRackCannotBeSetWhenCombinedSampleAndReagentRackIsUsed)
            End If

            ChangeRack(mySampleRack, Value)
            mySampleRack = Value
            InvalidateRack(RackType.Sample)
        End Set
    End Property

    ''' <summary>
    ''' Devided into RackR1 and RackR2
    ''' </summary>
  <Category("RunTime")> _
    Public ReadOnly Property RackR1() As Rack
        Get
            ' With a combined rack, R1 is the combined rack in the reagent slot; otherwise R1
            ' is the sample rack and R2 the reagent rack.
            If Not (myReagentRack.RackType = RackType.SampleAndReagent) Then Return SampleRack
            Return ReagentRack
        End Get
    End Property

    ''' <summary>
    ''' Devided into RackR1 and RackR2
    ''' </summary>
    <Category("RunTime")> _
    Public ReadOnly Property RackR2() As Rack
        Get
            If Not (myReagentRack.RackType = RackType.SampleAndReagent) Then Return ReagentRack
            Return SampleRack
        End Get
    End Property

    ''' <summary>
    ''' Pixelheight reserved for the reagent rack title 
    ''' </summary>
    ''' <remarks>Typically such the height of a combobox</remarks>
    <Description("Space in pixels reserved for a reagent rack title, typically used to reserve an area for a rack selection combo box"), _
    Browsable(True), _
    Category("Appearance"), _
    DefaultValue(0)>
 Public Property ReservedReagentRackTitleHeight() As Integer
        Get
            Return _reservedReagentRackTitleHeight
        End Get
        Set(ByVal Value As Integer)
            ' Heights must lie between 0 and the primary screen's working-area height.
            If Value < 0 Or Value > Screen.PrimaryScreen.WorkingArea.Height Then Throw New RackTrayException(RackTrayExceptionType.InvalidRackTitleHeight)

            If Not Value = _reservedReagentRackTitleHeight Then
                _reservedReagentRackTitleHeight = Value
                Dim myScale As Scale = GetMyScale()
                ' The sample rack is not moved here; OnPaint and GetObjectRectangle place it
                ' below both titles.
                myReagentRack.Move(0, myScale.Pixels2CentiMillimeter(_reservedReagentRackTitleHeight))
                InvalidateRackTray()
            End If

        End Set
    End Property

    ''' <summary>
    ''' Pixelheight reserved for the sample rack title 
    ''' </summary>
    ''' <remarks>Typically such the height of a combobox</remarks>
    <Description("Space in pixels reserved for a sample rack title, typically used to reserve an area for a rack selection combo box"), _
    Browsable(True), _
    Category("Appearance"), _
    DefaultValue(0)>
 Public Property ReservedSampleRackTitleHeight() As Integer
        Get
            Return _reservedSampleRackTitleHeight
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Or Value > Screen.PrimaryScreen.WorkingArea.Height Then Throw New RackTrayException(RackTrayExceptionType.InvalidPropertyValue)

            If Not Value = _reservedSampleRackTitleHeight Then
                _reservedSampleRackTitleHeight = Value
                Dim myScale As Scale = GetMyScale()
                ' The sample rack sits below both title areas, so its offset is the sum of
                ' both heights.
                mySampleRack.Move(0, myScale.Pixels2CentiMillimeter(_reservedSampleRackTitleHeight + _reservedReagentRackTitleHeight))
                InvalidateRackTray()
            End If

        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the control should be highlighted or not
    ''' </summary>
    <Description("Should the entire control be highlighted? Typically used to mark that a rack has been selected."), _
 DefaultValue(0), _
  Category("Appearance"), _
 Browsable(True)>
  Public Property Highlight() As Boolean
        Get
            Return myHighlight
        End Get
        Set(ByVal Value As Boolean)
            myHighlight = Value
            InvalidateRackTray()
        End Set
    End Property

    ''' <summary>
    ''' Automatic Drag'n'Drop of vials is either suported or not.
    ''' </summary>
    <Description("Enables/Disables the automatic drag n' drop function"), _
     DefaultValue(False), _
     Category("Behavior"), _
     Browsable(True)>
    Public Property AutomaticDragAndDrop() As Boolean
        Get
            Return myAutomaticDrapAndDrop
        End Get
        Set(ByVal Value As Boolean)
            myAutomaticDrapAndDrop = Value
        End Set
    End Property

    ''' <summary>
    ''' Enables/Disables support of Swapping vials
    ''' </summary>
    ''' <remarks>Independent of the setting, an exception will always be thrown when vial is dropped
    ''' on an occupied vial with a RackTrayException type DropVialFailiureVialInUse. If the settings is
    ''' set to true, the exception will be catchable with a RackTrayException type VialDropRejected</remarks>
    <Description("Enables/Disables vial swapping support. If a vial is dropped on an occupied vial the contents are swapped."), _
     DefaultValue(False), _
     Category("Behavior"), _
     Browsable(True)>
    Public Property AllowDragAndDropVialSwapping() As Boolean
        Get
            Return myAllowDragAndDropVialSwapping
        End Get
        Set(ByVal Value As Boolean)
            myAllowDragAndDropVialSwapping = Value
        End Set
    End Property

    ''' <summary>
    ''' Hides the grey highlight of the selected vial(s)
    ''' </summary>
    ''' <remarks>This does not disable the multi select meachanism</remarks>
    <Description("Hides/Shows the selection marker"), _
        DefaultValue(False), _
        Category("Appearance"), _
        Browsable(True)>
    Public Property HideSelection() As Boolean
        Get
            Return myHideSelection
        End Get
        Set(ByVal Value As Boolean)
            myHideSelection = Value
            ' Only the focused vial is invalidated; other selected vials keep their look until
            ' the next full repaint.
            If Not mySelectedVial Is Nothing Then InvalidateVial(mySelectedVial, VialAreaType.Selection)
        End Set
    End Property

    ''' <summary>
    ''' In general it should not be possible to add more that the usable volume to
    ''' a vial, therefore an exception is thrown. However, in case of mix vials or special
    ''' vials set by the user it might be desired to use until max or dead volume.<br/>
    ''' <b>Note 1</b> In this case the UsedVolume becomes a info parameter and can not be 
    ''' used to calculate how much can be added. You have to calculate using the TotalVial
    ''' volume (visible volume + dead volume) 
    ''' <b>Note 2</b> Disabling this function is also neccessary to find out whether a
    ''' special vial will be obescured by the vial above
    ''' </summary>
    <Category("Behavior"), _
     Browsable(True), _
     DefaultValue(True), _
     Description("Enables/Disables vial overuse protection, i.e. should an exception be fired if the usable volume of a vial is exceeded")>
  Public Property EnableVialVolumeOveruseProtection() As Boolean
        Get
            Return myRnableVialVolumeOveruseProtection
        End Get
        Set(ByVal Value As Boolean)
            myRnableVialVolumeOveruseProtection = Value
            ' This is pushed to the racks attached now; ChangeRack applies it to racks
            ' attached later.
            myReagentRack.EnableVialVolumeOveruseProtection = Value
            myReagentStationRack.EnableVialVolumeOveruseProtection = Value
            mySampleRack.EnableVialVolumeOveruseProtection = Value
        End Set
    End Property

    ''' <summary>
    ''' Hides the Labels of the control (mainly used for microplates for the names of the vials)
    ''' <b>Default:</b> Labels are SHOWN<br/>
    ''' </summary>
    <Description("Hides/Shows any defined rack text labels. Labels are typically defined for microplates to show the vial names"), _
     DefaultValue(False), _
      Category("Appearance"), _
      Browsable(True)>
  Public Property HideLabels() As Boolean
        Get
            Return myHideLabels
        End Get
        Set(ByVal Value As Boolean)
            myHideLabels = Value
            InvalidateRackTray()
        End Set
    End Property

    ''' <summary>
    ''' Returns the Selected Vial or Setzes the selected vial
    ''' </summary>
    <Category("RunTime")> _
  Public Property SelectedVial() As Vial
        Get
            Return mySelectedVial
        End Get
        Set(ByVal Value As Vial)
            ' Nothing is allowed and clears the selection; a vial outside this tray or a
            ' locked vial is rejected before any state changes.
            If Not Value Is Nothing Then
                If Not IsVialPresent(Value) Then
                    Throw New RackTrayException(RackTrayExceptionType.VialNotPresentInRackTray)
                ElseIf Value.Locked Then
                    Throw New RackTrayException(RackTrayExceptionType.CannotSelectLockedVial)
                End If
            End If

            Dim previousSelectedVial As Vial = mySelectedVial

            mySelectedVial = Value
            ' Setting a single vial replaces the whole multi-selection.
            mySelectedVials.ResetSelection(Value)
            ' Handlers run before the redraw; the previous vial may be Nothing, which
            ' InvalidateVial ignores.
            RaiseEvent SelectedVialChanged(Me, New SelectedVialChangedEventArgs(previousSelectedVial, mySelectedVial))

            InvalidateVial(previousSelectedVial, VialAreaType.Focus)
            InvalidateVial(mySelectedVial, VialAreaType.Focus)
        End Set
    End Property

    ''' <summary>
    ''' Contains all selected vials
    ''' </summary>
  <Category("RunTime")> _
  Public ReadOnly Property SelectedVials() As SelectedVials
        Get
            Return mySelectedVials
        End Get
    End Property

    ''' <summary>
    ''' Contains all the vial despite what rack they are part of
    ''' </summary>
    ''' <remarks>The collection is not writeable.</remarks>
  <Category("RunTime")> _
    Public ReadOnly Property Vials() As Vials
        Get
            ' The combined list is cached and rebuilt only after OnRedrawRack clears it.
            PrepareVialArrayIfNecessary()
            Return myVials
        End Get
    End Property

#End Region

#Region " Methodes "

    Public Overridable Sub SetRacks(ByVal rack1 As Rack, ByVal rack2 As Rack)


        Dim SampleRack As Rack = Nothing, ReagentRack As Rack = Nothing, CombinedRack As Rack = Nothing

        ' Argument order does not matter; racks are sorted by type. For each type the first
        ' rack is kept unless it is empty, so a second rack of the same type replaces it only
        ' then.
        For Each ThisRack As Rack In New Rack() {rack1, rack2}
            If Not ThisRack Is Nothing Then
                Select Case ThisRack.RackType
                    Case RackType.Reagent
                        If ReagentRack Is Nothing OrElse ReagentRack.IsEmpty Then
                            ReagentRack = ThisRack
                        End If
                    Case RackType.Sample, RackType.CircularSampleRack
                        If SampleRack Is Nothing OrElse SampleRack.IsEmpty Then
                            SampleRack = ThisRack
                        End If
                    Case RackType.SampleAndReagent
                        If CombinedRack Is Nothing OrElse CombinedRack.IsEmpty Then
                            CombinedRack = ThisRack
                        End If
                End Select
            End If
        Next

        ' A missing reagent rack becomes an empty Reagent rack, and a missing sample rack
        ' becomes an empty rack of the sample type already in use. Passing Nothing twice
        ' therefore clears both slots.
        If ReagentRack Is Nothing Then ReagentRack = New Rack(RackType.Reagent)
        If SampleRack Is Nothing Then SampleRack = New Rack(mySampleRack.RackType)

        ' The combined rack is used only when it is non-empty, or when it is empty and both
        ' separate racks are empty too; otherwise the separate racks win. An empty combined
        ' rack never hides a loaded sample or reagent rack.
        If CombinedRack Is Nothing OrElse (CombinedRack.IsEmpty AndAlso (Not ReagentRack.IsEmpty OrElse Not SampleRack.IsEmpty)) Then
            ' ReagentRack is assigned before SampleRack on purpose: if the tray currently
            ' holds a combined rack, the SampleRack setter would throw until the reagent slot
            ' has been switched back to a plain Reagent rack.
            Me.ReagentRack = ReagentRack
            Me.SampleRack = SampleRack
        Else
            Me.ReagentRack = CombinedRack
        End If

    End Sub

    Public Function IsVialSelected(ByVal vial As Vial) As Boolean
        Return mySelectedVials.Contains(vial)
    End Function

    Public Sub SelectVialsAffectedByNeedles(ByVal firstVial As Vial, ByVal needlesFork As NeedlesConfiguration)
        ' The vials are added to the current selection without resetting it; firstVial must
        ' belong to a rack.
        Dim tempArray() As Vial = firstVial.Rack.GetVialsAffectedByNeedles(firstVial, needlesFork)
        mySelectedVials.AddRange(tempArray)
    End Sub


    ''' <summary>
    ''' Creates a metafile with the size of pixelSize and draws the rack into the metafile.
    ''' The physical size used within the metafile is reduced to the real used size of the 
    ''' racks. The method returns the used size encapsulated in the reference parameter usedSpace
    ''' </summary>
    ''' <remarks>This method is typically used to draw the control into clipboard</remarks>
    Public Overridable Function CreateMetaFile(ByVal refGraphics As Graphics, ByVal pixelSize As Size, ByRef usedSpace As Size) As Metafile
        Dim myRectangle As New Rectangle(0, 0, pixelSize.Width, pixelSize.Height)
        Dim myGraph As Graphics

        'Establish the graphic to draw on
        Dim hdc As IntPtr = refGraphics.GetHdc()
        Try
            Dim myMetafile As New Metafile(hdc, myRectangle, MetafileFrameUnit.Pixel)
            myGraph = Graphics.FromImage(myMetafile)

            'Draw rackTray anchored top left
            PrintRack(myGraph, myRectangle, usedSpace)
            myGraph.Dispose()
            myMetafile.Dispose()

            'Resize the metafile to used space
            myRectangle = New Rectangle(0, 0, usedSpace.Width, usedSpace.Height)
            myMetafile = New Metafile(hdc, myRectangle, MetafileFrameUnit.Pixel)
            myGraph = Graphics.FromImage(myMetafile)
            PrintRack(myGraph, myRectangle, usedSpace)
            myGraph.Dispose()
            Return (myMetafile)
        Finally
            refGraphics.ReleaseHdc(hdc)
        End Try
    End Function


    ''' <summary>
    ''' Draws the available racks into the rectangle, anchored top left, and returns the pixel
    ''' size that they take.
    ''' </summary>
    Private Sub PrintRack(ByVal graphics As Graphics, ByVal rectangle As Rectangle, ByRef usedSpace As Size)
        Dim printScale As New Scale(rectangle, _centiMillimeterRectangle.Size, graphics)
        For Each rack As Rack In New Rack() {myReagentStationRack, myReagentRack, mySampleRack}
            If rack.IsAvailable Then rack.Draw(printScale, Not myHideLabels)
        Next
        usedSpace = printScale.CentiMillimeter2Pixels(_centiMillimeterRectangle).Size
    End Sub

    Public Function HitTest(ByVal x As Integer, ByVal y As Integer, ByRef vial As Vial) As Boolean
        Return HitTest(New Point(x, y), vial)
    End Function

    Public Overridable Function HitTest(ByVal point As Point, ByRef vial As Vial) As Boolean
        Dim myScale As Scale = GetMyScale()
        ' Racks are tried in the order station, reagent, sample. If a rack reports a hit but
        ' yields no vial, the result is False and later racks are not tried.
        If myReagentStationRack.IsAvailable AndAlso myReagentStationRack.HitTest(myScale, point, vial) Then
            Return Not vial Is Nothing
        ElseIf myReagentRack.IsAvailable AndAlso myReagentRack.HitTest(myScale, point, vial) Then
            Return Not vial Is Nothing
        ElseIf mySampleRack.IsAvailable AndAlso mySampleRack.HitTest(myScale, point, vial) Then
            Return Not vial Is Nothing
        Else
            Return False
        End If
    End Function

    Public Function HitTestRack(ByVal x As Integer, ByVal y As Integer, ByRef rack As Rack) As Boolean
        Return HitTestRack(New Point(x, y), rack)
    End Function

    Public Overridable Function HitTestRack(ByVal point As Point, ByRef rack As Rack) As Boolean
        Dim myScale As Scale = GetMyScale()

        If myReagentStationRack.IsAvailable AndAlso _
        myReagentStationRack.IsPointInRack(myScale, point) Then
            rack = myReagentStationRack
            Return True
        ElseIf myReagentRack.IsAvailable AndAlso myReagentRack.IsPointInRack(myScale, point) Then
            rack = myReagentRack
            Return True
        ElseIf mySampleRack.IsAvailable AndAlso mySampleRack.IsPointInRack(myScale, point) Then
            rack = mySampleRack
            Return True
        Else
            ' Unlike HitTest, a miss always resets the rack argument to Nothing.
            rack = Nothing
            Return False
        End If
    End Function

    ''' <summary>
    ''' Checks in the tray if there is a vial present with the given name
    ''' </summary>
    ''' <param name="name">Name of the vial in florm of S1..S1536, R1H1..R1H2 or R2H1..R2H2</param>
    ''' <returns>Boolean: True is vial with name is prtresent, false if not</returns>
    Public Function IsVialPresent(ByVal name As String) As Boolean
        Dim dummy As Vial = Nothing
        Return IsVialPresent(name, dummy)
    End Function

    ''' <summary>
    ''' Checks in the tray if there is a vial present with the given name and returns the 
    ''' vial with the given name
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="vialWithName">Reference that will containt the vil for the given name</param>
    ''' <returns>Either true of false indicating whether the vial is present or not</returns>
    Public Function IsVialPresent(ByVal name As String, ByRef vialWithName As Vial) As Boolean
        ' Names are matched in upper case. The station prefix is tested before the reagent
        ' prefix, and any name matching neither is looked up in the sample rack. A name of
        ' Nothing throws.
        name = name.ToUpper
        If name.StartsWith(myReagentStationRack.RackPositionId) Then
            Return myReagentStationRack.IsVialPresent(name, vialWithName)
        ElseIf name.StartsWith(myReagentRack.RackPositionId) Then
            Return myReagentRack.IsVialPresent(name, vialWithName)
        Else
            Return mySampleRack.IsVialPresent(name, vialWithName)
        End If
    End Function

    ''' <summary>
    ''' Checks whether a vial with the given instance is in the racktray
    ''' </summary>
    ''' <remarks>Also checks instances in non-occupied vials</remarks>
    Public Function IsVialPresent(ByVal vial As Vial) As Boolean

        ' This checks only whether the vial belongs to one of the three attached racks by
        ' reference, so empty positions count as present too.
        If vial.Rack Is mySampleRack Or vial.Rack Is myReagentRack Or vial.Rack Is myReagentStationRack Then Return True
        Return False
    End Function

    Public Function IsVialWithTagPresent(ByVal tagInteger As Integer, ByRef vialWithTag As Vial) As Boolean
        ' The first rack that reports a match wins, searched station, reagent, sample. On a
        ' miss the out argument is always reset to Nothing.
        If myReagentStationRack.IsVialWithTagPresent(tagInteger, vialWithTag) Then Return True
        If myReagentRack.IsVialWithTagPresent(tagInteger, vialWithTag) Then Return True
        If mySampleRack.IsVialWithTagPresent(tagInteger, vialWithTag) Then Return True

        vialWithTag = Nothing
        Return False
    End Function

    Public Function IsVialWithTagPresent(ByVal tagString As String, ByRef vialWithTag As Vial) As Boolean
        If myReagentStationRack.IsVialWithTagPresent(tagString, vialWithTag) Then Return True
        If myReagentRack.IsVialWithTagPresent(tagString, vialWithTag) Then Return True
        If mySampleRack.IsVialWithTagPresent(tagString, vialWithTag) Then Return True

        vialWithTag = Nothing
        Return False
    End Function

    Public Function IsVialWithTagPresent(ByVal tag As Object, ByRef vialWithTag As Vial) As Boolean
        If myReagentStationRack.IsVialWithTagPresent(tag, vialWithTag) Then Return True
        If myReagentRack.IsVialWithTagPresent(tag, vialWithTag) Then Return True
        If mySampleRack.IsVialWithTagPresent(tag, vialWithTag) Then Return True

        vialWithTag = Nothing
        Return False
    End Function

    Public Function IsVialWithDisplayNamePresent(ByVal displayName As String, _
                                                 ByRef vialWithDisplayName As Vial) As Boolean
        ' Display names are searched in the order sample, reagent, station, the reverse of the
        ' tag search, so with duplicate display names the sample rack wins.
        If mySampleRack.IsVialWithDisplayNamePresent(displayName, vialWithDisplayName) Then Return True
        If myReagentRack.IsVialWithDisplayNamePresent(displayName, vialWithDisplayName) Then Return True
        If myReagentStationRack.IsVialWithDisplayNamePresent(displayName, vialWithDisplayName) Then Return True
        vialWithDisplayName = Nothing
        Return False
    End Function

    Public Function IsVialWithDisplayNamePresent(ByVal displayName As String, _
                                                 ByVal includeRackId As Boolean, _
                                                 ByRef vialWithDisplayName As Vial) As Boolean
        displayName = displayName.ToUpper
        ' With includeRackId, only the rack whose prefix matches is searched. A name matching
        ' no prefix falls through and returns False.
        If includeRackId Then
            If displayName.StartsWith(mySampleRack.RackPositionId) Then
                Return mySampleRack.IsVialWithDisplayNamePresent(displayName, includeRackId, vialWithDisplayName)
            ElseIf displayName.StartsWith(myReagentRack.RackPositionId) Then
                Return myReagentRack.IsVialWithDisplayNamePresent(displayName, includeRackId, vialWithDisplayName)
            ElseIf displayName.StartsWith(myReagentStationRack.RackPositionId) Then
                Return myReagentStationRack.IsVialWithDisplayNamePresent(displayName, includeRackId, vialWithDisplayName)
            End If
        Else
            If mySampleRack.IsVialWithDisplayNamePresent(displayName, includeRackId, vialWithDisplayName) Then Return True
            If myReagentRack.IsVialWithDisplayNamePresent(displayName, includeRackId, vialWithDisplayName) Then Return True
            If myReagentStationRack.IsVialWithDisplayNamePresent(displayName, includeRackId, vialWithDisplayName) Then Return True
        End If

        vialWithDisplayName = Nothing

        Return False
    End Function

    ''' <summary>
    ''' Seaches for the matching vial. If vialName starts with S, R1 or R2 the race and
    ''' type of the string can be determined and the search is simplified
    ''' </summary>
    ''' <remarks>In most cases the nane will start with the rackposition</remarks>
    Public Function FindMatchingVial(ByVal vialName As String, ByVal flags As FindMatchingVialFlags) As Vial
        Dim myIncludeRackId As Boolean
        Dim myVial As Vial = Nothing
        vialName = vialName.Trim.ToUpper
        ' The prefix test uses the trimmed name before spaces are removed, so "S 12" counts as
        ' carrying a rack id.
        myIncludeRackId = vialName.StartsWith(mySampleRack.RackPositionId) _
                                   OrElse vialName.StartsWith(myReagentRack.RackPositionId) _
                                   OrElse vialName.StartsWith(myReagentStationRack.RackPositionId)

        ' InputProbablyName tries position names before display names; other flags try display
        ' names first. Either way the space-free form is tried last.
        If flags = FindMatchingVialFlags.InputProbablyName Then
            If IsVialPresent(vialName, myVial) Then
                Return myVial
            ElseIf IsVialWithDisplayNamePresent(vialName, myVial) Then
                Return myVial
            Else
                vialName = vialName.Replace(" ", "")
                If IsVialPresent(vialName, myVial) Then
                    Return myVial
                ElseIf myIncludeRackId AndAlso IsVialWithDisplayNamePresent(vialName, myIncludeRackId, myVial) Then
                    Return myVial
                ElseIf IsVialWithDisplayNamePresent(vialName, False, myVial) Then
                    Return myVial
                End If
            End If
        Else
            If IsVialWithDisplayNamePresent(vialName, myVial) Then
                Return myVial
            ElseIf myIncludeRackId AndAlso IsVialWithDisplayNamePresent(vialName, myIncludeRackId, myVial) Then
                Return myVial
            ElseIf IsVialWithDisplayNamePresent(vialName, False, myVial) Then
                Return myVial
            Else
                vialName = vialName.Replace(" ", "")
                If IsVialPresent(vialName, myVial) Then
                    Return myVial
                End If
            End If
        End If
        Return Nothing
    End Function

    Public Function GetVial(ByVal name As String) As Vial
        name = name.ToUpper
        If name.StartsWith(myReagentStationRack.RackPositionId) Then
            Return myReagentStationRack.GetVial(name)
        ElseIf name.StartsWith(myReagentRack.RackPositionId) Then
            Return myReagentRack.GetVial(name)
        Else
            Return mySampleRack.GetVial(name)
        End If
    End Function

    Public Function GetVialWithTag(ByVal tagInteger As Integer) As Vial
        Dim myVial As Vial = Nothing
        If myReagentStationRack.IsVialWithTagPresent(tagInteger, myVial) Then Return myVial
        If myReagentRack.IsVialWithTagPresent(tagInteger, myVial) Then Return myVial
        If mySampleRack.IsVialWithTagPresent(tagInteger, myVial) Then Return myVial

        ' Unlike IsVialWithTagPresent, no match throws instead of returning Nothing.
        Throw New RackTrayException(RackTrayExceptionType.NoVialMatchingCriteria)
    End Function

    Public Function GetVialWithTag(ByVal tagString As String) As Vial
        Dim myVial As Vial = Nothing
        If myReagentStationRack.IsVialWithTagPresent(tagString, myVial) Then Return myVial
        If myReagentRack.IsVialWithTagPresent(tagString, myVial) Then Return myVial
        If mySampleRack.IsVialWithTagPresent(tagString, myVial) Then Return myVial

        Throw New RackTrayException(RackTrayExceptionType.NoVialMatchingCriteria)
    End Function

    Public Function GetVialWithTag(ByVal tag As Object) As Vial
        Dim myVial As Vial = Nothing
        If myReagentStationRack.IsVialWithTagPresent(tag, myVial) Then Return myVial
        If myReagentRack.IsVialWithTagPresent(tag, myVial) Then Return myVial
        If mySampleRack.IsVialWithTagPresent(tag, myVial) Then Return myVial

        Throw New RackTrayException(RackTrayExceptionType.NoVialMatchingCriteria)
    End Function

    Public Function GetVialWithDisplayName(ByVal displayName As String) As Vial
        Dim myVial As Vial = Nothing
        If IsVialWithDisplayNamePresent(displayName, myVial) Then Return myVial
        Throw New RackTrayException(RackTrayExceptionType.NoVialMatchingCriteria)
    End Function

    Public Sub BeginUpdate()
        ' This is a single flag, not a counter: one EndUpdate ends any number of BeginUpdate
        ' calls and always repaints the whole tray.
        myRedrawDisabled = True
    End Sub

    Public Sub EndUpdate()
        myRedrawDisabled = False
        InvalidateRackTray()
    End Sub

    Public Overridable Function GetObjectRectangle(ByVal rackObjectId As RackObjectIds) As Rectangle
        Dim myRectangle As Rectangle

        Dim myScale As Scale = GetMyScale()
        ' The racks are placed with the same offsets OnPaint uses, so the rectangles match the
        ' drawn layout even before the first paint.
        myReagentRack.Move(0, myScale.Pixels2CentiMillimeter(_reservedReagentRackTitleHeight))
        Dim mySampleRackOffset As Integer = _reservedSampleRackTitleHeight
        If Not myRackTrayType = RackTrayTypes.CircularRackTray Then mySampleRackOffset += _reservedReagentRackTitleHeight
        mySampleRack.Move(0, myScale.Pixels2CentiMillimeter(mySampleRackOffset))

        Select Case rackObjectId
            Case RackObjectIds.ReagentRack
                Return myScale.CentiMillimeter2Pixels(myReagentRack.CentiMillimeterRectangle)

            Case RackObjectIds.ReagentRackTitle
                myRectangle = myScale.CentiMillimeter2Pixels(myReagentRack.CentiMillimeterRectangle)
                ' A title area is the strip of the reserved height directly above its rack.
                myRectangle.Y -= _reservedReagentRackTitleHeight
                myRectangle.Height = _reservedReagentRackTitleHeight
                Return myRectangle

            Case RackObjectIds.ReagentStationRack
                Return myScale.CentiMillimeter2Pixels(myReagentStationRack.CentiMillimeterRectangle)

            Case RackObjectIds.SampleRack
                Return myScale.CentiMillimeter2Pixels(mySampleRack.CentiMillimeterRectangle)

            Case RackObjectIds.SampleRackTitle
                myRectangle = myScale.CentiMillimeter2Pixels(mySampleRack.CentiMillimeterRectangle)
                myRectangle.Y -= _reservedSampleRackTitleHeight
                myRectangle.Height = _reservedSampleRackTitleHeight
                Return myRectangle
            Case Else
                Throw New RackTrayException(RackTrayExceptionType.InvalidRackObjectId)
        End Select
    End Function

  Public Overridable Function GetUsedSize() As Size
    Dim scale As Scale = GetMyScale()
    ' The size is the scaled tray plus one 4-pixel margin plus both title heights.
    Dim result As Size = New System.Drawing.Size(scale.CentiMillimeter2PixelsX(_centiMillimeterRectangle.Width) + _marginal, scale.CentiMillimeter2PixelsY(_centiMillimeterRectangle.Height) + _marginal + _reservedReagentRackTitleHeight + _reservedSampleRackTitleHeight)
    Return result
  End Function


    Public Function FormatVialDisplayName(ByVal vialName As String, ByVal displayFormat As Boolean) As String
        If displayFormat Then
            ' Both branches do the same lookup; displayFormat only chooses DisplayName or
            ' FullName, and an unknown name is formatted as text.
            Dim myVial As Vial = FindMatchingVial(vialName, FindMatchingVialFlags.InputProbablyName)
            If myVial Is Nothing Then Return FormatVialName(vialName, displayFormat)
            Return myVial.DisplayName
        Else
            Dim myVial As Vial = FindMatchingVial(vialName, FindMatchingVialFlags.InputProbablyName)
            If myVial Is Nothing Then Return FormatVialName(vialName, displayFormat)
            Return myVial.FullName
        End If
    End Function

#End Region

#Region " Shared "

    Private Shared myDragVialCursor As System.Windows.Forms.Cursor
    Private Shared myMergeVialsCursor As System.Windows.Forms.Cursor
    Private Shared myDropVialForbiddenCursor As System.Windows.Forms.Cursor
    Private Shared mySwapVialsCursor As System.Windows.Forms.Cursor
    Private Shared myLockedVialCursor As System.Windows.Forms.Cursor
    Public Shared Function GetCursor(ByVal rackTrayCursor As RackTrayCursors) As Cursor
        Select Case rackTrayCursor
            Case RackTrayCursors.DragVial
                ' Cursors are loaded once from embedded resources found through the Rack type
                ' and shared by every RackTray instance.
                If myDragVialCursor Is Nothing Then
                    Dim myRack As New Rack
                    myDragVialCursor = New Cursor(myRack.GetType, "DragVial.cur")
                End If
                Return myDragVialCursor
            Case RackTrayCursors.MergeVials
                If myMergeVialsCursor Is Nothing Then
                    Dim myRack As New Rack
                    myMergeVialsCursor = New Cursor(myRack.GetType, "MergeVials.cur")
                End If
                Return myMergeVialsCursor
            Case RackTrayCursors.DropVialForbidden
                If myDropVialForbiddenCursor Is Nothing Then
                    Dim myRack As New Rack
                    myDropVialForbiddenCursor = New Cursor(myRack.GetType, "DropVialForbidden.cur")
                End If
                Return myDropVialForbiddenCursor
            Case RackTrayCursors.SwapVials
                If mySwapVialsCursor Is Nothing Then
                    Dim myRack As New Rack
                    mySwapVialsCursor = New Cursor(myRack.GetType, "SwapVials.cur")
                End If
                Return mySwapVialsCursor
            Case RackTrayCursors.LockedVial
                If myLockedVialCursor Is Nothing Then
                    Dim myRack As New Rack
                    myLockedVialCursor = New Cursor(myRack.GetType, "LockedVial.cur")
                End If
                Return myLockedVialCursor
            Case Else
                Throw New RackTrayException(RackTrayExceptionType.InvalidPropertyValue)
        End Select
    End Function

    Public Shared Function FormatVialName(ByVal positionName As String, ByVal userFormat As Boolean) As String
        Dim Rack As String
        Dim Tube As String
        positionName = positionName.Trim.ToUpper

        ' Any name beginning with "S" counts as a sample position. For example, "s12" gives "S
        ' 12" or "S12", "r2 h1" gives "R2 H1" or "R2H1", and a name with no known prefix, such
        ' as "H 2", is put in R1 as "R1 H2".
        If positionName.StartsWith("S") Then 'S1...S1536
            Rack = "S"
            Tube = positionName.Substring(1).Trim
        ElseIf positionName.StartsWith("R1") Or positionName.StartsWith("R2") Then
            Rack = positionName.Substring(0, 2)
            Tube = positionName.Substring(2).Trim
        Else
            Rack = "R1"
            Tube = positionName.Replace(" ", "")
        End If

        If userFormat Then
            Return String.Format("{0} {1}", Rack, Tube)
        Else
            Return String.Format("{0}{1}", Rack, Tube)
        End If
    End Function

#End Region

#Region " Friend/Protected "

    ''' <summary>
    ''' Triggers the redrawing of a vial
    ''' </summary>
    Friend Sub InvalidateVial(ByVal vial As Vial, ByVal redraw As VialAreaType, Optional ByVal scale As Scale = Nothing)

        If myRedrawDisabled Or vial Is Nothing Then Return
        ' A caller invalidating several vials can pass one scale to avoid rebuilding it for
        ' each vial.
        If scale Is Nothing Then scale = GetMyScale()
        Invalidate(vial.GetPixelRectangle(scale, redraw))

    End Sub


    ''' <summary>
    ''' Triggers the redrawing of a vial array
    ''' </summary>
    Friend Sub InvalidateVials(ByVal vials As ArrayList, ByVal redraw As VialAreaType)

        If myRedrawDisabled Then Return
        Dim myScale As Scale = GetMyScale()
        Dim myVial As Vial
        For Each myVial In vials
            Invalidate(myVial.GetPixelRectangle(myScale, redraw))
        Next
    End Sub

    Private Sub InvalidateRackTray()
        If Not myRedrawDisabled Then Invalidate()
    End Sub

    Private Sub InvalidateRack(ByVal rackType As RackType)
        If myRedrawDisabled Then Return
        ' A control with zero width or height has nothing to invalidate.
        If Width = 0 Then Return
        If Height = 0 Then Return

        Dim myScale As New Scale
        ' This scale maps the full client area, without margins or title heights, unlike
        ' GetMyScale.
        myScale.ScaleArea(Nothing, New Rectangle(0, 0, Width, Height), _centiMillimeterRectangle.Size)

        Dim myRackArea As New Rectangle()
        Select Case rackType
            Case RackType.S51ReagentStation
                myRackArea = myReagentStationRack.CentiMillimeterRectangle

            Case RackType.A100ReagentStation
                myRackArea = myReagentStationRack.CentiMillimeterRectangle

            Case RackType.Reagent
                myRackArea = myReagentRack.CentiMillimeterRectangle

            Case RackType.Sample
                myRackArea = mySampleRack.CentiMillimeterRectangle

            Case RackType.SampleAndReagent
                myRackArea = Rectangle.Union(myReagentRack.CentiMillimeterRectangle, mySampleRack.CentiMillimeterRectangle)
        End Select

        Invalidate(myScale.CentiMillimeter2Pixels(myRackArea))
    End Sub

    Private Sub InvalidateRack(ByVal rack As Rack)
        If myRedrawDisabled Then Return
        Dim myScale As Scale = GetMyScale()
        Invalidate(myScale.CentiMillimeter2Pixels(rack.CentiMillimeterRectangle))
    End Sub

    ''' <summary>
    ''' This function returns the main scale however taking into account the
    ''' _marginal, title areas and the physical shrinkage of the tray
    ''' </summary>
    Friend Function GetMyScale(Optional ByVal g As Graphics = Nothing) As Scale
        ' The drawing area is the client area minus a 4-pixel margin on each side and minus
        ' both title heights. For example, a 400x300 control with titles of 20 and 25 gives
        ' Rectangle(4, 4, 392, 247).
        Dim myArea As New Rectangle(_marginal, _marginal, Width - (2 * _marginal), Height - (2 * _marginal) - _reservedReagentRackTitleHeight - _reservedSampleRackTitleHeight)
        Return New Scale(myArea, _centiMillimeterRectangle.Size, g)
    End Function

    Private Sub PrepareVialArrayIfNecessary()
        If myVialArray Is Nothing Then
            ' The list order is sample, reagent, station, and its capacity is sized up front.
            myVialArray = New ArrayList(mySampleRack.Vials.Count + myReagentRack.Vials.Count + myReagentStationRack.Vials.Count)
            For Each vial As Vial In mySampleRack.Vials
                myVialArray.Add(vial)
            Next vial

            For Each vial As Vial In myReagentRack.Vials
                myVialArray.Add(vial)
            Next vial

            For Each vial As Vial In myReagentStationRack.Vials
                myVialArray.Add(vial)
            Next vial

            myVials = New Vials(myVialArray)
        End If
    End Sub

    Protected Sub ChangeRack(ByVal originalRack As Rack, ByVal newRack As Rack, Optional ByVal updateRackSite As Boolean = False)
        If Not originalRack Is Nothing Then
            ' The handlers are removed so a detached rack can no longer redraw, or answer
            ' availability for, this tray.
            RemoveHandler originalRack.RedrawRack, AddressOf OnRedrawRack
            RemoveHandler originalRack.RedrawVial, AddressOf OnRedrawVial
            RemoveHandler originalRack.CheckIfUsedInRackTray, AddressOf OnCheckIfUsedInRackTray
            RemoveHandler originalRack.CheckIfRackIsAvailable, AddressOf OnCheckIfRackIsAvailable

            ' Unless updateRackSite is set, the new rack takes over the old rack's location,
            ' area and scale.
            If Not updateRackSite Then
                Dim scale As New Drawing.Point
                Dim centiMillimeterRectangle As Rectangle = Nothing
                Dim location As Drawing.Point = Nothing
                originalRack.GetRackTraySite(location, centiMillimeterRectangle, scale)
                newRack.SetRackTraySite(location, centiMillimeterRectangle, scale)
            End If

            ' This clears any selection in the old rack and drops the cached vial list.
            OnRedrawRack(originalRack, True)
        End If
        newRack.EnableVialVolumeOveruseProtection = myRnableVialVolumeOveruseProtection
        AddHandler newRack.RedrawRack, AddressOf OnRedrawRack
        AddHandler newRack.RedrawVial, AddressOf OnRedrawVial
        AddHandler newRack.CheckIfUsedInRackTray, AddressOf OnCheckIfUsedInRackTray
        AddHandler newRack.CheckIfRackIsAvailable, AddressOf OnCheckIfRackIsAvailable
    End Sub


    Protected Function Ask4MouseActionPermission(ByVal mouseAction As AutomaticMouseActions, ByVal vial As Vial) As Boolean
        Dim e As BeforeMouseActionEventArgs = New BeforeMouseActionEventArgs(mouseAction, vial)
        RaiseEvent BeforeMouseAction(Me, e)
        ' With no handler attached, Cancel stays False and the action is allowed.
        Return Not e.Cancel
    End Function

    Protected Function Ask4MouseActionPermission(ByVal mouseAction As AutomaticMouseActions, ByVal sourceVial As Vial, ByVal destinationVial As Vial) As Boolean
        Dim e As BeforeMouseActionEventArgs = New BeforeMouseActionEventArgs(mouseAction, sourceVial, destinationVial)
        RaiseEvent BeforeMouseAction(Me, e)
        Return Not e.Cancel
    End Function

    ''' <summary>
    ''' Overwriting paintevent itself, is much faster as it avoids unnecessary redraw of the surface.
    ''' The kind of eventhandling is similare to report engines.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
    End Sub


    ''' <summary>
    ''' Overwriting paintevent itself, is much faster as it avoids unnecessary redraw of the surface.
    ''' The kind of eventhandling is similar to report engines.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If myRedrawDisabled Then Return
        Dim myBuffer As Bitmap = Nothing
        Dim myBufferGraphic As Graphics = Nothing
        Dim handlerbrush As SolidBrush = Nothing
        Try
            ' Everything is drawn into an off-screen bitmap and copied once at the end.
            ' Together with the empty OnPaintBackground this avoids flicker.
            myBuffer = New Bitmap(Width, Height, e.Graphics)

            'Establish Graphics object for temp media      
            myBufferGraphic = Graphics.FromImage(myBuffer)
            If myRackTrayType = RackTrayTypes.CircularRackTray Then myBufferGraphic.SmoothingMode = SmoothingMode.AntiAlias

            Dim myScale As Scale = GetMyScale(myBufferGraphic)

            'Calculating myRectangle of the total area used by RackTray
            Dim myRectangle As Rectangle = myScale.CentiMillimeter2Pixels(_centiMillimeterRectangle)
            myRectangle.Inflate(_marginal, _marginal)
            ' A circular tray does not add the reagent title height, because its reagent rack
            ' is never available (see OnCheckIfRackIsAvailable).
            If myRackTrayType <> RackTrayTypes.CircularRackTray Then _
            myRectangle.Height += _reservedReagentRackTitleHeight
            myRectangle.Height += _reservedSampleRackTitleHeight

            'Background
            handlerbrush = New SolidBrush(BackColor)
            myBufferGraphic.FillRectangle(handlerbrush, New Rectangle(0, 0, Width, Height))

            'Rackborer in case of a circular rack as there is no rackborder for rectangeled objects
            If myRackTrayType = RackTrayTypes.CircularRackTray Then ControlPaint.DrawBorder3D(myBufferGraphic, myRectangle, Border3DStyle.Sunken)

            'Selection Frame
            If myHighlight Then
                Dim myBrush As New SolidBrush(SystemColors.Highlight)
                myBufferGraphic.FillRectangle(myBrush, myRectangle)
                myBrush.Dispose()
                Dim myInnerRectangle As Rectangle = myRectangle
                myInnerRectangle.Inflate(-4, -4)
                myBufferGraphic.FillRectangle(handlerbrush, myInnerRectangle)
                ControlPaint.DrawSelectionFrame(myBufferGraphic, True, myRectangle, myInnerRectangle, BackColor)
            End If
            handlerbrush.Dispose()

            'ReagentStationRack
            If myReagentStationRack.IsAvailable Then
                ' In a circular tray the station rack sits below the sample title instead of
                ' the reagent title.
                If myRackTrayType = RackTrayTypes.CircularRackTray Then myReagentStationRack.Move(0, myScale.Pixels2CentiMillimeter(_reservedSampleRackTitleHeight))
                myReagentStationRack.Draw(myScale, Not myHideLabels)
            End If

            'ReagentRack
            If myReagentRack.IsAvailable Then
                ' The racks are re-placed on every paint because the pixel offset of the title
                ' areas converts to a different centi-millimetre distance whenever the scale
                ' changes with the control size.
                myReagentRack.Move(0, myScale.Pixels2CentiMillimeter(_reservedReagentRackTitleHeight))
                myReagentRack.Draw(myScale, Not myHideLabels)
            End If

            'SampleRack
            If mySampleRack.IsAvailable Then
                Dim mySampleRackOffset As Integer = _reservedSampleRackTitleHeight
                If Not myRackTrayType = RackTrayTypes.CircularRackTray Then mySampleRackOffset += _reservedReagentRackTitleHeight
                mySampleRack.Move(0, myScale.Pixels2CentiMillimeter(mySampleRackOffset))
                mySampleRack.Draw(myScale, Not myHideLabels)
            End If

            'Selected vials
            If Not myHideSelection Then
                If Not mySelectedVial Is Nothing Then
                    For Each myVial As Vial In mySelectedVials
                        myVial.Draw(myScale, DrawVialFlags.Selected)
                    Next

                    ' The focus look is drawn only while the control has focus, which is why
                    ' OnGotFocus and OnLostFocus invalidate the selected vial.
                    If Me.Focused Then mySelectedVial.Draw(myScale, DrawVialFlags.Focus Or DrawVialFlags.Selected)
                End If

                'Pressed vials
                If Not myPressedVial Is Nothing Then myPressedVial.Draw(myScale, DrawVialFlags.Pressed)
            End If

            'Draw Temp Buffer to final as a block of Pixels (BitBlt)
            e.Graphics.DrawImageUnscaled(myBuffer, 0, 0)

            myBufferGraphic.Dispose()
            myBuffer.Dispose()
            e.Dispose()
            myExceptionOnLastPaint = False
        Catch exp As System.ArgumentException
            ' Only the first failure in a row raises the Exception event. Later failures
            ' return silently, and the next successful paint resets the flag. This stops one
            ' bad size from flooding handlers on every repaint.
            If myExceptionOnLastPaint Then
                Return
            End If
            myExceptionOnLastPaint = True
            RaiseEvent Exception(Me, New ExceptionEventArgs(New RackTrayException(RackTrayExceptionType.RackTooSmallToBeDrawn, exp)))
        Catch exp As Exception
            If myExceptionOnLastPaint Then
                Return
            End If
            myExceptionOnLastPaint = True
            RaiseEvent Exception(Me, New ExceptionEventArgs(New RackTrayException(RackTrayExceptionType.DrawControlFailure, exp)))
        Finally
            If Not handlerbrush Is Nothing Then handlerbrush.Dispose()
            If Not myBufferGraphic Is Nothing Then myBufferGraphic.Dispose()
            If Not myBuffer Is Nothing Then myBuffer.Dispose()
        End Try
    End Sub

    ''' <summary>
    '''  Handles the Mouse Down Event. Calls the HitTest Method to find out if pressed vial.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim myVial As Vial = Nothing
        Try
            ' Only the left button starts a press, and only on a vial; a press on empty space
            ' or a rack border leaves myMovingVial False.
            If (e.Button And MouseButtons.Left) = MouseButtons.Left AndAlso HitTest(e.X, e.Y, myVial) Then

                'Identify Hit Vial
                myPressedVial = myVial
                myMovingVial = True

                'Visualy Mark Vial
                InvalidateVial(myVial, VialAreaType.Selection)    'Remove Selection Area
                ' Drag only starts on an occupied vial with AutomaticDragAndDrop on. A locked
                ' vial just shows the locked cursor and ends the multi-selection; no drag
                ' source is set.
                If (myAutomaticDrapAndDrop) And (myVial.IsUsed) Then
                    If myVial.Locked Then
                        'Clicked on Vial and provides auto drag and drops
                        ' but the vial is locked, therefore prvide error feedback
                        ' to the main application only
                        myOriginalCursor = Me.Cursor
                        Me.Cursor = GetCursor(RackTrayCursors.LockedVial)
                        'Stop Selection of vials as soon as drag and drop is
                        'enabled and only a single vial is selected
                        mySelectedVials.Clear()
                    ElseIf Ask4MouseActionPermission(AutomaticMouseActions.VialBeginDrag, myVial) Then
                        ' The cursor in use before the drag is kept so it can be restored on
                        ' drop, on abort or after an exception.
                        myOriginalCursor = Me.Cursor
                        Me.Cursor = GetCursor(RackTrayCursors.DragVial)
                        myDragAndDropSourceVial = myVial
                        ' Locked vials are handled above, so the SelectedVial setter cannot
                        ' throw CannotSelectLockedVial here.
                        SelectedVial = myVial
                        RaiseEvent VialClick(Me, New VialClickEventArgs(myVial))
                    End If
                End If
            End If

            MyBase.OnMouseDown(e)
        Catch exp As Exception
            RaiseEvent Exception(Me, New ExceptionEventArgs(New RackTrayException(RackTrayExceptionType.ExceptionInOnMouseDown, exp)))
        End Try
    End Sub

    ''' <summary>
    '''  Handles the Mouse Move Event.
    ''' </summary>
    ''' <remarks>Specifically used to draw the flat darkblue pressed border</remarks>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim myVial As Vial = Nothing
        Dim myScale As Scale
        Try
            'Triggers Redraw of buttonborders
            If myMovingVial Then
                HitTest(e.X, e.Y, myVial)

                If Not myVial Is myPressedVial Then
                    myScale = GetMyScale()
                    If Not myPressedVial Is Nothing Then InvalidateVial(myPressedVial, VialAreaType.Selection, myScale)    'Erase highlight
                    If Not myVial Is Nothing Then InvalidateVial(myVial, VialAreaType.Selection, myScale)   'Draw highlight
                    myPressedVial = myVial
                End If

                ' Only do this if DragAndDrop is In Progress
                If Not myDragAndDropSourceVial Is Nothing Then
                    'Managment Pointer/Cursor
                    If myVial Is myDragAndDropSourceVial Then
                        Me.Cursor = myOriginalCursor
                    ElseIf myVial Is Nothing Then
                        Me.Cursor = GetCursor(RackTrayCursors.DropVialForbidden)
                    Else
                        ' Pointer is above a vial while dragging
                        If myVial.IsUsed Then
                            ' Only allow to drag & drop over used vial if swapping is anbled
                            If myAllowDragAndDropVialSwapping AndAlso myVial.CanBeSwappedWith(myDragAndDropSourceVial) Then
                                Me.Cursor = GetCursor(RackTrayCursors.SwapVials)
                            Else
                                Me.Cursor = GetCursor(RackTrayCursors.DropVialForbidden)
                            End If
                        ElseIf myVial.Locked Then
                            Me.Cursor = GetCursor(RackTrayCursors.DropVialForbidden)
                        Else
                            Me.Cursor = GetCursor(RackTrayCursors.DragVial)
                        End If
                    End If

                ElseIf Not myOriginalCursor Is Nothing Then    'Drag'n'drop auto flag is disabled
                    ' Drag&Drop is disabled, but still visualize a click on a locked vial
                    If Not myVial Is Nothing AndAlso myVial.Locked Then
                        Me.Cursor = GetCursor(RackTrayCursors.LockedVial)
                    Else
                        Me.Cursor = myOriginalCursor
                    End If

                End If
            End If
            MyBase.OnMouseMove(e)
        Catch exp As Exception
            RaiseEvent Exception(Me, New ExceptionEventArgs(New RackTrayException(RackTrayExceptionType.ExceptionInOnMouseMove, exp)))
        End Try
    End Sub

    ''' <summary>
    ''' Every rejection raises VialDropRejected with its reason before returning False, so
    ''' callers do not raise it again.
    ''' </summary>
    Protected Function VerifyVialDrop(ByVal sourceVial As Vial, ByVal destinationVial As Vial) As Boolean

        ' A mix vial (MixVolume > 0) needs a rack that supports mix vials, a capacity of at
        ' least MixVolume, and a dead volume no larger than the space left. For example,
        ' MixVolume 500 and Volume 200 need MaxVolume >= 500 and MinVolume <= 300.
        If sourceVial.MixVolume > 0 Then
            If Not destinationVial.Rack.SupportsMixVials Then
                RaiseEvent VialDropRejected(Me, New VialDropRejectedEventArgs(sourceVial, destinationVial, DropRejectReason.RackDoesNotSupportMixVials))
                Return False
            ElseIf destinationVial.MaxVolume < sourceVial.MixVolume Then
                RaiseEvent VialDropRejected(Me, New VialDropRejectedEventArgs(sourceVial, destinationVial, DropRejectReason.MixVialCapacityTooSmall))
                Return False
            ElseIf destinationVial.MinVolume > sourceVial.MixVolume - sourceVial.Volume Then
                RaiseEvent VialDropRejected(Me, New VialDropRejectedEventArgs(sourceVial, destinationVial, DropRejectReason.MixVialDeadVolumeTooBig))
                Return False
            End If

        ElseIf destinationVial.UsableVolume < sourceVial.Volume Then
            RaiseEvent VialDropRejected(Me, New VialDropRejectedEventArgs(sourceVial, destinationVial, DropRejectReason.VialCapacityToSmall))
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    '''  Handles the Mouse Up Event. Calls HitTest Method to find out if pressed vial.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)

        'Initilisations
        Dim myReleasedVial As Vial = Nothing
        Dim myScale As Scale = GetMyScale()
        Dim mySuccessFlag As Boolean

        Try
            ' Only a left-button release that ends a press on a vial is handled here; any
            ' other release is passed straight to the base class.
            If Not myMovingVial OrElse (e.Button And MouseButtons.Left) <> MouseButtons.Left Then
                MyBase.OnMouseUp(e)
                Return
            End If

            'Visually UnPress Vial
            If Not myPressedVial Is Nothing Then InvalidateVial(myPressedVial, VialAreaType.Selection, myScale)
            myPressedVial = Nothing
            myMovingVial = False


            ' Identify Possible Drop-Target
            If HitTest(e.X, e.Y, myReleasedVial) AndAlso _
              Ask4MouseActionPermission(AutomaticMouseActions.SelectVial, myReleasedVial) AndAlso _
              Not myReleasedVial.Locked Then _
              SelectedVial = myReleasedVial    'Sets Selected vial

            If Not myDragAndDropSourceVial Is Nothing Then
                Me.Cursor = myOriginalCursor
                myOriginalCursor = Nothing

                '=====================
                '' Identify Drop Target
                '=====================
                If (myReleasedVial Is Nothing) Then
                    ' Do Nothing
                ElseIf (myReleasedVial Is myDragAndDropSourceVial) Then
                    ' Ignore. The vial has been dragged and dropped on the same vial.
                ElseIf myReleasedVial.Locked Then
                    ' Reject Drop on top of a Locked vial
                    RaiseEvent VialDropRejected(Me, New VialDropRejectedEventArgs(myDragAndDropSourceVial, myReleasedVial, DropRejectReason.LockedVial))
                    mySuccessFlag = False

                    '============================================================================
                ElseIf (myReleasedVial.IsUsed) Then

                    If myAllowDragAndDropVialSwapping Then
                        ' Trying to swap vial(s)
                        mySuccessFlag = VerifyVialDrop(myDragAndDropSourceVial, myReleasedVial)

                        ' A swap has to fit both ways, so the destination contents are also
                        ' checked against the source vial.
                        If mySuccessFlag Then
                            ' Verification of Destination Vial
                            mySuccessFlag = VerifyVialDrop(myReleasedVial, myDragAndDropSourceVial)
                        End If

                    Else
                        ' Destination is not empty. No swaping of vials is allowed.
                        RaiseEvent VialDropRejected(Me, New VialDropRejectedEventArgs(myDragAndDropSourceVial, myReleasedVial, DropRejectReason.VialAlreadyInUse))
                        mySuccessFlag = False
                    End If

                    '============================================================================
                Else
                    ' Check if there is enough capacity in destinationVial
                    mySuccessFlag = VerifyVialDrop(myDragAndDropSourceVial, myReleasedVial)

                End If

                '============================================================================
                '' Drop the Vial 
                '============================================================================
                If mySuccessFlag AndAlso Ask4MouseActionPermission(AutomaticMouseActions.VialDrop, myDragAndDropSourceVial, myReleasedVial) Then

                    ' A used destination can only get here when swapping is allowed and both
                    ' checks passed, so its contents are exchanged. Otherwise the source is
                    ' copied and then cleared, which moves it.
                    If myReleasedVial.IsUsed Then
                        myReleasedVial.SwapVialContentsWith(myDragAndDropSourceVial)
                    Else
                        myDragAndDropSourceVial.CopyContentTo(myReleasedVial)
                        myDragAndDropSourceVial.Clear()
                    End If

                    InvalidateVial(myDragAndDropSourceVial, VialAreaType.Selection)
                    RaiseEvent VialDropCompleted(Me, New VialDropCompletedEventArgs(myReleasedVial))
                End If

                myDragAndDropSourceVial = Nothing
                '============================================================================
            Else
                'Reset Mousepointer after DragAndDrop abort
                If Not myOriginalCursor Is Nothing Then
                    Me.Cursor = myOriginalCursor
                    myOriginalCursor = Nothing
                End If
            End If

            MyBase.OnMouseUp(e)

            ' VialClick is raised after the base handler for any vial under the pointer, with
            ' or without a drag.
            If Not myReleasedVial Is Nothing Then RaiseEvent VialClick(Me, New VialClickEventArgs(myReleasedVial))

        Catch exp As Exception
            ' Exceptions are raised as an event rather than thrown, since they happen inside
            ' Windows message handling. The cursor is then restored, and any second failure
            ' there is ignored.
            RaiseEvent Exception(Me, New ExceptionEventArgs(New RackTrayException(RackTrayExceptionType.ExceptionInOnMouseUp, exp)))

            'Try to restoring cursor
            Try
                If Not myOriginalCursor Is Nothing Then
                    Me.Cursor = myOriginalCursor
                    myOriginalCursor = Nothing
                End If
            Catch ex As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    '''  Handles the GotFocus Event Redraw Focus Rectangle
    ''' </summary>
    ''' <remarks>As Tray Control with Focus does not raise GDI Focus event's the focus within
    ''' the application is tracked by the application focus within time of last Mouse/Keyboard Events</remarks>
    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        Try
            If Not mySelectedVial Is Nothing Then InvalidateVial(mySelectedVial, VialAreaType.Focus)
        Catch
        End Try
    End Sub

    ''' <summary>
    '''  Handles the LostFocus Event
    ''' </summary>
    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        Try
            If Not mySelectedVial Is Nothing Then InvalidateVial(mySelectedVial, VialAreaType.Focus)
        Catch
        End Try
    End Sub

    ''' <summary>
    '''  To Act and Operate like the normal Windows Controls just set the Focus Event
    '''  to the track of the window focus. As the app itself has focus news keybord operations
    '''  are reflected in the track
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        Try
            MyBase.OnClick(e)
            ' The control takes focus on click so the focus look is shown on the selected
            ' vial.
            Focus()
        Catch
        End Try
    End Sub

    ''' <summary>
    '''  Handles the Key Press Event
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
        Catch exp As Exception
            MsgBox(exp.ToString)
        End Try
    End Sub

    ''' <summary>
    '''  Handles the Key Down Event
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
        Catch exp As Exception
            MsgBox(exp.ToString)
        End Try

    End Sub

    ''' <summary>
    '''  Handles the Key Up Event
    ''' </summary>
    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
        Catch exp As Exception
            MsgBox(exp.ToString)
        End Try
    End Sub

    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            ' Arrow keys are claimed as input keys so they reach the key handlers instead of
            ' moving focus to another control.
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right
                Return True
            Case Else
                Return MyBase.IsInputKey(keyData)
        End Select
    End Function

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The license is released before the base control is disposed.
        If Not _license Is Nothing Then _license.Dispose()
        MyBase.Dispose(disposing)
    End Sub


#End Region

#Region " Private "

    '=============================================

    Private Sub OnRedrawRack(ByVal rack As Rack, ByVal contentChanged As Boolean)

        ' If the focused vial is in the changed rack, the whole selection is cleared through
        ' the property, which raises SelectedVialChanged. Otherwise only that rack's vials
        ' leave the multi-selection.
        If Not mySelectedVial Is Nothing Then
            If mySelectedVial.Rack Is rack Then
                Me.SelectedVial = Nothing
            Else
                mySelectedVials.RemoveVialsInRack(rack)
            End If
        End If

        myVialArray = Nothing
        InvalidateRack(rack)

    End Sub
    '=============================================

    '=============================================

    Private Sub OnRedrawVial(ByVal vial As Vial, ByVal redrawSelectionArea As Boolean)
        Dim myScale As Scale = GetMyScale()

        If redrawSelectionArea Then
            InvalidateVial(vial, VialAreaType.Selection)
        Else
            InvalidateVial(vial, VialAreaType.Vial)
        End If

    End Sub
    '=============================================

    '=============================================

    Private Sub OnCheckIfUsedInRackTray(ByRef rackTray As RackTray)
        ' A rack uses this to find the tray it is attached to through the ByRef argument.
        rackTray = Me
    End Sub
    '=============================================


    '=============================================

    Private Sub OnCheckIfRackIsAvailable(ByVal rack As Rack, ByRef isAvailable As Boolean)
        isAvailable = True
        ' These rules mirror the property setters: the sample slot is unavailable in
        ' ReagentRackOnly or while a combined rack fills the reagent slot. Types not listed
        ' stay available.
        Select Case rack.RackType
            Case RackType.Reagent
                If myRackTrayType = RackTrayTypes.SampleRackOnly Or myRackTrayType = RackTrayTypes.CircularRackTray Then isAvailable = False
            Case RackType.Sample
                If myRackTrayType = RackTrayTypes.ReagentRackOnly Then
                    isAvailable = False
                ElseIf myReagentRack.RackType = RackType.SampleAndReagent Then
                    isAvailable = False
                End If
            Case RackType.S51ReagentStation, RackType.A100ReagentStation
                If myRackTrayType = RackTrayTypes.NoReagentStation Or myRackTrayType = RackTrayTypes.SampleRackOnly Or myRackTrayType = RackTrayTypes.ReagentRackOnly Then isAvailable = False
        End Select
    End Sub
    '=============================================

#End Region

End Class
