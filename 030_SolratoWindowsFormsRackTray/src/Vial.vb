' Models one vial position in a rack. Its place comes from a PositionAnchor and its size and
' volume limits from a VialType, and it tracks fill state such as volume, optional mix volume,
' color, content, booking, lock and marker. Volume setters check limits only when the owning rack
' enables overuse protection, and color and marker changes ask the rack to redraw through
' RedrawRequestFromVial. Geometry is kept in centimillimeters and turned into pixels through a
' Scale for hit testing and drawing. The nested VialSortComparer orders vials by rack and then by
' one of several modes, falling back to SortIndex.
Option Explicit On 
Option Strict On

Imports System.Windows.Forms
Imports System.Drawing
Imports System.Text
Imports System.Collections

Public Class Vial
    Implements ICloneable


    '*************************************************************
    ' Member Variables
    '*************************************************************
    Private _name, _displayName As String
    ''' <summary>
    ''' Key handed to the position anchor to obtain the centre coordinates, the pixel position and,
    ''' for circular anchors, the angle.
    ''' </summary>
    Private _index As Point

    ' available to assembly Solrato.Windows.Forms.RackTray only
    Friend _positionAnchor As PositionAnchor
    Friend _vialType As VialType

    ' private to this class
    Private _rack As Rack
    Private _color As Color
    Private _volume As Int32
    Private _mixVolume As Int32
    Private _booked As Boolean = False
    Private _locked As Boolean = False
    Private _tag As Object
    Private _content As String = ""
    ''' <summary>
    ''' Declared WithEvents so that the marker's Redraw event reaches _marker_Redraw; reassigning
    ''' the field rewires the handler to the new marker.
    ''' </summary>
    Dim WithEvents _marker As VialMarker = Nothing
    Private _definitionOrder As Int32
    ''' <summary>
    ''' Holds -1 after ClearRowAndColumn, and the Row and Column properties throw on that value.
    ''' </summary>
    Private _column As Int32
    Private _row As Int32
    ''' <summary>
    ''' Tie-breaker used by VialSortComparer when the chosen mode finds two vials equal.
    ''' </summary>
    Private _sortIndex As Int32


    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property FullName() As String
        Get
            ' Concatenates with no separator, so a rack id "R1" and a vial name "A3" give "R1A3".
            ' ToString returns this value.
            Return _rack.RackPositionId + _name
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            ' Unlike FullName, this form inserts a space between the rack id and the display name,
            ' and it is used only when the rack asks for it.
            If _rack.IncludeRackIdInVialDisplayNames Then
                Dim vialDisplayName As New StringBuilder(_rack.RackPositionId)
                vialDisplayName.Append(" "c)
                vialDisplayName.Append(_displayName)
                Return vialDisplayName.ToString
            Else
                Return _displayName
            End If
        End Get
    End Property

    Public ReadOnly Property MaxVolume() As Int32
        Get
            Return _vialType.maxVolume
        End Get
    End Property

    Public ReadOnly Property MinVolume() As Int32
        Get
            Return _vialType.minVolume
        End Get
    End Property

    Public ReadOnly Property UsableVolume() As Int32
        Get
            ' Capacity minus the dead volume. For example, max 2000 and min 100 give 1900.
            Return _vialType.maxVolume - _vialType.minVolume
        End Get
    End Property

    Public ReadOnly Property RemainingVolume() As Int32
        Get
            ' When a mix volume is set it replaces the type's maximum. With mix 1500, min 100 and
            ' volume 400 the result is 1000; without a mix volume and with max 2000 it would be
            ' 1500.
            If _mixVolume > 0 Then
                Return _mixVolume - _vialType.minVolume - _volume
            Else
                Return _vialType.maxVolume - _vialType.minVolume - _volume
            End If
        End Get
    End Property

    Public Property Volume() As Int32
        Get
            Return _volume
        End Get
        Set(ByVal value As Int32)
            ' The upper limit is enforced only when the rack enables protection. It is the usable
            ' volume, or mix volume minus min volume when a mix volume is set. The negative check
            ' below runs in every case.
            If _rack.EnableVialVolumeOveruseProtection Then
                If _mixVolume = 0 Then
                    If value > (_vialType.maxVolume - _vialType.minVolume) Then
                        Throw New RackTrayException(RackTrayExceptionType.ArgumentOutOfRangeException, "Volume")
                    End If
                ElseIf value > (_mixVolume - _vialType.minVolume) Then
                    Throw New RackTrayException(RackTrayExceptionType.ArgumentOutOfRangeException, "Volume")
                End If
            End If
            If value < 0 Then
                Throw New RackTrayException(RackTrayExceptionType.ArgumentOutOfRangeException, "Volume")
            Else
                _volume = value
            End If
        End Set
    End Property

    Public Property MixVolume() As Int32
        Get
            Return _mixVolume
        End Get
        Set(ByVal value As Int32)
            ' Zero is always allowed, which clears the mix state; any other value needs a rack
            ' that supports mix vials.
            If Not _rack.SupportsMixVials AndAlso value <> 0 Then
                Throw New RackTrayException(RackTrayExceptionType.RackDoesNotSupportMixVials)
            End If
            ' With protection on, the mix volume must lie in (min, max] and must still hold the
            ' current volume above the dead volume. For example, with min 100 and volume 500, a
            ' mix volume of 550 is rejected because 500 > 450.
            If _rack.EnableVialVolumeOveruseProtection AndAlso (value > 0) Then
                If value > _vialType.maxVolume Then
                    Throw New RackTrayException(RackTrayExceptionType.ArgumentOutOfRangeException, "MixVolume")
                ElseIf value <= _vialType.minVolume Then
                    Throw New RackTrayException(RackTrayExceptionType.ArgumentOutOfRangeException, "MixVolume")
                ElseIf _volume > (value - _vialType.minVolume) Then
                    Throw New RackTrayException(RackTrayExceptionType.ArgumentOutOfRangeException, "Volume vs. MixVolume")
                End If
            End If
            If value < 0 Then
                Throw New RackTrayException(RackTrayExceptionType.ArgumentOutOfRangeException, "MixVolume")
            Else
                _mixVolume = value
            End If
        End Set
    End Property

    Public ReadOnly Property RequiredVolume() As Int32
        Get
            ' Defined only for plain vials: the volume plus the dead minimum. A mix vial throws
            ' instead of returning a value.
            If _mixVolume > 0 Then
                Throw New RackTrayException(RackTrayExceptionType.VialRequiredVolumeIsNotAvailableForMixVials)
            End If
            Return _volume + _vialType.minVolume
        End Get
    End Property

    Public Property Booked() As Boolean
        Get
            Return _booked
        End Get
        Set(ByVal value As Boolean)
            _booked = value
        End Set
    End Property

    Public Property Locked() As Boolean
        Get
            Return _locked
        End Get
        Set(ByVal value As Boolean)
            _locked = value
        End Set
    End Property

    Public ReadOnly Property IsUsed() As Boolean
        Get
            'vial is used if it has been defined in RackTray XML data file
            If (_booked = False) AndAlso (_volume <= 0) AndAlso (_mixVolume <= 0) AndAlso (_content.Length <= 0) Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public ReadOnly Property IsVolumeOverused() As Boolean
        Get
            ' Evaluated regardless of the rack's protection flag, so it can report overuse of
            ' values that were set while protection was off. For mix vials it also checks the mix
            ' volume against the type's maximum.
            If _mixVolume > 0 Then
                If (_volume <= _mixVolume - _vialType.minVolume AndAlso _mixVolume <= _vialType.maxVolume) Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return _volume > Me.UsableVolume
            End If
        End Get
    End Property

    Friend Property PositionAnchor() As PositionAnchor
        Get
            Return _positionAnchor
        End Get
        Set(ByVal Value As PositionAnchor)
            _positionAnchor = Value
        End Set
    End Property

    Public ReadOnly Property Rack() As Rack
        Get
            Return _rack
        End Get
    End Property

    Public ReadOnly Property IsCircular() As Boolean
        Get
            Return _vialType.IsCircular
        End Get
    End Property

    Public ReadOnly Property X() As Int32
        Get
            ' X and Y are the vial's centre as given by the anchor; GetCentiMillimeterRectangle
            ' builds the outline around them.
            Return _positionAnchor.GetX(_index)
        End Get
    End Property

    Public ReadOnly Property Y() As Int32
        Get
            Return _positionAnchor.GetY(_index)
        End Get
    End Property

    Public ReadOnly Property Angle() As Single
        Get
            If TypeOf _positionAnchor Is CircularPositionAnchor Then
                ' Only circular anchors carry an angle, which is reported relative to
                ' ANGLE_OFFSET; every other anchor yields 0.
                Return CType(_positionAnchor, CircularPositionAnchor).GetAngle(_index) - ANGLE_OFFSET
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property DefinitionOrder() As Int32
        Get
            Return _definitionOrder
        End Get
    End Property

    Public ReadOnly Property Row() As Int32
        Get
            If _row = -1 Then
                Throw New RackTrayException(RackTrayExceptionType.NotSupportedForAssymetricRacks)
            End If
            Return _row
        End Get
    End Property

    Public ReadOnly Property Column() As Int32
        Get
            If _column = -1 Then
                Throw New RackTrayException(RackTrayExceptionType.NotSupportedForAssymetricRacks)
            End If
            Return _column
        End Get
    End Property

    Public Property Color() As Color
        Get
            Return _color
        End Get
        Set(ByVal newColor As Color)
            Dim redrawVial As Boolean
            ' Compares ARGB values rather than Color equality, so a named color and an identical
            ' ARGB color count as unchanged and trigger no redraw.
            If _color.ToArgb <> newColor.ToArgb Then
                redrawVial = True
            End If
            _color = newColor
            If redrawVial Then
                _rack.RedrawRequestFromVial(Me, False)
            End If
        End Set
    End Property

    Public Property Tag() As Object
        Get
            Return _tag
        End Get
        Set(ByVal value As Object)
            _tag = value
        End Set
    End Property

    Public Property Content() As String
        Get
            Return _content
        End Get
        Set(ByVal Value As String)
            _content = Value
        End Set
    End Property

    Public ReadOnly Property WellName() As String
        Get
            Return _vialType.wellName
        End Get
    End Property

    Public Property SortIndex() As Int32
        Get
            Return _sortIndex
        End Get
        Set(ByVal Value As Int32)
            _sortIndex = Value
        End Set
    End Property

    Public Property Marker() As VialMarker
        Get
            Return _marker
        End Get
        Set(ByVal value As VialMarker)
            ' Requests a redraw on every assignment, even when the same marker is set again.
            _marker = value
            _rack.RedrawRequestFromVial(Me, False)
        End Set
    End Property

    Friend Property DisplayNameWithoutRackId() As String
        Get
            Return _displayName
        End Get
        Set(ByVal Value As String)
            _displayName = Value
        End Set
    End Property

    '*************************************************************
    ' Constructors
    '*************************************************************
    ' Constructor for Vials based on any type of PositionAnchor
    Friend Sub New(ByVal name As String, ByVal index As Point, ByVal positionAnchor As PositionAnchor, ByVal vialType As VialType, ByVal rack As Rack, ByVal definitionOrder As Int32, ByVal row As Int32, ByVal column As Int32)
        ' The display name starts equal to the name, and the color starts as the system window
        ' color, which Clear also restores.
        _name = name
        _displayName = name
        _index = index
        _positionAnchor = positionAnchor
        _vialType = vialType
        _rack = rack
        _definitionOrder = definitionOrder
        _row = row
        _column = column
        _color = SystemColors.Window
    End Sub

    Friend Function Clone() As Vial
        ' Full copy, including position, lock and display name. Anchor, type, rack, tag and marker
        ' are reference copies, so they are shared with the original.
        Dim clonedVial As New Vial(Me._name, Me._index, Me._positionAnchor, Me._vialType, Me._rack, Me._definitionOrder, Me._row, Me._column)
        clonedVial._displayName = Me._displayName
        clonedVial._color = Me._color
        clonedVial._volume = Me._volume
        clonedVial._mixVolume = Me._mixVolume
        clonedVial._booked = Me._booked
        clonedVial._locked = Me._locked
        clonedVial._tag = Me._tag
        clonedVial._content = Me._content
        clonedVial._marker = Me._marker
        clonedVial._sortIndex = Me._sortIndex
        Return clonedVial
    End Function

    Public Sub CopyContentTo(ByVal vial As Vial)
        ' Copies only the fill state. Name, display name, position, lock and sort index stay with
        ' the target, so a swap moves contents but leaves locks in place.
        vial._content = Me._content
        vial._color = Me._color
        vial._volume = Me._volume
        vial._mixVolume = Me._mixVolume
        vial._booked = Me._booked
        vial._tag = Me._tag
        vial._marker = Me._marker
    End Sub

    '*************************************************************
    ' Methods
    '*************************************************************

    Public Sub Clear()
        Dim redrawVial As Boolean
        ' The redraw decision is based on the color alone and is taken before the reset. Clearing
        ' the content or marker of a vial that already has the window color therefore requests no
        ' redraw.
        If Me._color.ToArgb <> SystemColors.Window.ToArgb Then
            redrawVial = True
        End If
        Me._content = ""
        Me._color = SystemColors.Window
        Me._volume = 0
        Me._mixVolume = 0
        Me._booked = False
        Me._tag = Nothing
        Me._locked = False
        _marker = Nothing
        If redrawVial Then
            _rack.RedrawRequestFromVial(Me, False)
        End If
    End Sub

    Public Function CanBeSwappedWith(ByVal otherVial As Vial) As Boolean
        ' If either vial uses a mix volume, both racks must support mix vials.
        If _mixVolume > 0 OrElse otherVial._mixVolume > 0 Then
            If Not Me._rack.SupportsMixVials OrElse Not otherVial._rack.SupportsMixVials Then
                Return False
            End If
        End If

        'two vials can be swapped if the entire content of one vial fits into the other
        If _mixVolume > 0 Then
            ' For a mix vial, the other vial must hold the whole mix volume and its dead volume
            ' must fit in the unused part. For example, mix 1500 and volume 400 against max 2000
            ' and min 100 pass, because 2000 >= 1500 and 100 <= 1100.
            If otherVial.MaxVolume < _mixVolume OrElse otherVial.MinVolume > (_mixVolume - _volume) Then
                Return False
            End If
        ElseIf (otherVial.UsableVolume < _volume) Then
            Return False
        End If

        ' The same test in the other direction, so the swap is allowed only if each vial's content
        ' fits into the other.
        If otherVial._mixVolume > 0 Then
            If Me.MaxVolume < otherVial._mixVolume OrElse Me.MinVolume > (otherVial._mixVolume - otherVial._volume) Then
                Return False
            End If
        ElseIf Me.UsableVolume < otherVial._volume Then
            Return False
        End If

        Return True
    End Function

    Public Sub SwapVialContentsWith(ByVal otherVial As Vial)
        If Not Me.CanBeSwappedWith(otherVial) Then
            Throw New RackTrayException(RackTrayExceptionType.VialsAreIncompatibleAndCannotBeSwapped)
        Else
            ' A snapshot is needed because the next line overwrites this vial's contents. The
            ' clone then supplies the original contents to the other vial.
            Dim clonedVial As Vial = Me.Clone

            ' swap contents
            otherVial.CopyContentTo(Me)
            clonedVial.CopyContentTo(otherVial)
        End If
    End Sub

    Public Function GetCentiMillimeterRectangle() As Rectangle
        If _vialType.IsCircular Then
            Dim vialDiameter As Int32 = _vialType.Diameter
            ' Centred on X and Y. For example, a diameter of 1000 at X 5000 gives a left edge of
            ' 4500.
            Return New Rectangle(X - vialDiameter \ 2, Y - vialDiameter \ 2, vialDiameter, vialDiameter)
        Else
            Dim vialWidth As Int32 = _vialType.Width
            Dim vialHeight As Int32 = _vialType.Height
            Return New Rectangle(X - vialWidth \ 2, Y - vialHeight \ 2, vialWidth, vialHeight)
        End If
    End Function

    ' Used for vial click test detection
    Public Function HitTest(ByVal scale As Scale, ByVal pixelPoint As Point) As Boolean
        'the hit test must be done on vial area
        Dim vialPixelRectangle As Rectangle = Me.GetPixelRectangle(scale, VialAreaType.Vial)

        ' Rectangular vials use the bounding rectangle directly. Circular vials use it first as a
        ' quick reject and then as a circle test.
        If Not _vialType.IsCircular Then
            Return vialPixelRectangle.Contains(pixelPoint)
        Else
            If Not vialPixelRectangle.Contains(pixelPoint) Then
                Return False
            End If
            Dim vialPixelCenter As Point = _positionAnchor.GetPixelPosition(scale, _index)
            ' Floating-point division keeps half-pixel radii; the centre comes from the anchor's
            ' pixel position, not from the rectangle.
            Dim radius As Double = scale.CentiMillimeter2Pixels(_vialType.Diameter) / 2

            Dim deltaX As Double = pixelPoint.X - vialPixelCenter.X
            Dim deltaY As Double = pixelPoint.Y - vialPixelCenter.Y

            ' Both radii are equal, so this is a distance test. With radius 10 and an offset of
            ' (6,8), 36/100 + 64/100 = 1, which counts as a hit.
            If ((deltaX * deltaX) / (radius * radius) + (deltaY * deltaY) / (radius * radius)) <= 1 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Public Overrides Function ToString() As String
        Return Me.FullName
    End Function

    Friend Function GetPixelRectangle(ByVal scale As Scale, ByVal areaType As VialAreaType) As Rectangle
        ' The centre comes from the anchor and the size from the scale's offset-free length
        ' conversion, so only the position is shifted by the scale's origin.
        Dim vialCenter As Point = _positionAnchor.GetPixelPosition(scale, _index)
        Dim vialPixelRectangle As Rectangle
        If (_vialType.IsCircular) Then
            Dim vialDiameter As Int32 = scale.CentiMillimeter2Pixels(_vialType.Diameter)
            vialPixelRectangle = New Rectangle(vialCenter.X - vialDiameter \ 2, vialCenter.Y - vialDiameter \ 2, vialDiameter, vialDiameter)
        Else
            Dim vialWidth As Int32 = scale.CentiMillimeter2Pixels(_vialType.Width)
            Dim vialHeight As Int32 = scale.CentiMillimeter2Pixels(_vialType.Height)
            vialPixelRectangle = New Rectangle(vialCenter.X - vialWidth \ 2, vialCenter.Y - vialHeight \ 2, vialWidth, vialHeight)
        End If
        Return GetPixelRectangle(vialPixelRectangle, areaType)
    End Function

    Friend Shared Function GetPixelRectangle(ByVal vialPixelRectangle As Rectangle, ByVal areaType As VialAreaType) As Rectangle
        Select Case areaType
            Case VialAreaType.Vial
                Return vialPixelRectangle
            Case VialAreaType.Selection
                ' The selection area adds 2 pixels on every side, so a 20x20 vial at (0,0) becomes
                ' 24x24 at (-2,-2).
                vialPixelRectangle.Inflate(2, 2)
                Return vialPixelRectangle
            Case VialAreaType.Focus
                ' The focus area is the selection area plus one extra pixel in width and height,
                ' so the same vial gives 25x25.
                vialPixelRectangle.Inflate(2, 2)
                vialPixelRectangle.Width += 1
                vialPixelRectangle.Height += 1
                Return vialPixelRectangle
            Case Else
                ' Any other area type throws, so callers must pass one of the three handled
                ' values.
                Throw New RackTrayException(RackTrayExceptionType.InvalidVialAreaType)
        End Select
    End Function

    Friend Sub SetRack(ByVal rack As Rack)
        _rack = rack
    End Sub

    Friend Sub ClearRowAndColumn()
        ' Marks the vial as having no grid position; from then on Row and Column throw.
        _row = -1
        _column = -1
    End Sub

    Friend Sub Draw(ByVal scale As Scale, ByVal drawFlag As DrawVialFlags)
        ' Paint order matters: the selection highlight is drawn under the vial fill, followed by
        ' the outline, the marker, the pressed overlay and the focus rectangle, each drawn over
        ' the previous layers.
        Dim vialBrush As New SolidBrush(_color)
        Dim vialPixelRectangle As Rectangle = Me.GetPixelRectangle(scale, VialAreaType.Vial)

        Dim selectionPixelRectangle As Rectangle = GetPixelRectangle(vialPixelRectangle, VialAreaType.Selection)
        If (_vialType.IsCircular) Then
            If (drawFlag And DrawVialFlags.Selected) = DrawVialFlags.Selected Then
                scale.g.FillEllipse(SystemBrushes.Highlight, selectionPixelRectangle)
            End If
            scale.g.FillEllipse(vialBrush, vialPixelRectangle)
            scale.g.DrawEllipse(SystemPens.ControlText, vialPixelRectangle)
        Else
            If (drawFlag And DrawVialFlags.Selected) = DrawVialFlags.Selected Then
                scale.g.FillRectangle(SystemBrushes.Highlight, selectionPixelRectangle)
                scale.g.DrawRectangle(SystemPens.Highlight, selectionPixelRectangle)
            End If
            scale.g.FillRectangle(vialBrush, vialPixelRectangle)
            scale.g.DrawRectangle(SystemPens.ControlText, vialPixelRectangle)
        End If
        ' The brush is disposed here because it is only needed for the fills above.
        vialBrush.Dispose()

        'draw marker (if any)
        If (_marker IsNot Nothing) Then
            _marker.Draw(scale.g, vialPixelRectangle)
        End If

        ' The pressed state reuses the standard radio button for circular vials and the mixed
        ' check box for rectangular ones, both sized to the selection area.
        If (drawFlag And DrawVialFlags.Pressed) = DrawVialFlags.Pressed Then
            If (_vialType.IsCircular) Then
                ControlPaint.DrawRadioButton(scale.g, selectionPixelRectangle, ButtonState.Pushed)
            Else
                ControlPaint.DrawMixedCheckBox(scale.g, selectionPixelRectangle, ButtonState.Pushed)
            End If
        End If

        If (drawFlag And DrawVialFlags.Focus) = DrawVialFlags.Focus Then
            Dim focusRectangle As Rectangle = Me.GetPixelRectangle(scale, VialAreaType.Focus)

            ' Patch to draw at least one missing white pixel for rectangular vials
            If (Not _vialType.IsCircular) Then
                scale.g.DrawRectangle(System.Drawing.Pens.White, selectionPixelRectangle)
            End If

            ControlPaint.DrawFocusRectangle(scale.g, focusRectangle)
        End If
    End Sub

    Friend Sub DrawFocus(ByVal scale As Scale)
        'not drawn here
    End Sub

    Friend Sub DrawPressed(ByVal scale As Scale)
        'not drawn here
    End Sub

    Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
        ' Routes the interface call to the strongly typed Clone, so both return the same full
        ' copy.
        Return Me.Clone
    End Function

    '*************************************************************
    ' Events
    '*************************************************************

    Private Sub _marker_Redraw(ByVal sender As VialMarker) Handles _marker.Redraw
        'a change of marker visual status requires redraw of the vial
        _rack.RedrawRequestFromVial(Me, True)
    End Sub


    '*************************************************************
    ' Helper class VialSortComparer
    '*************************************************************

    Public Class VialSortComparer
        Implements System.Collections.IComparer

        ''' <summary>
        ''' Left at None, vials are compared by the chosen mode alone; Ascending or Descending first
        ''' orders them by the rack's position id.
        ''' </summary>
        Dim _rackSortOrder As SortOrder = SortOrder.None 'none = don't sort by rack, ascending or descending = sort by rack
        Dim _sortingMode As VialSortByOptions
        ''' <summary>
        ''' Applied only to a non-zero result from the chosen mode; SortIndex tie-breaks always stay
        ''' ascending.
        ''' </summary>
        Dim _sortOrder As SortOrder

        Public Sub New(ByVal sortingMode As VialSortByOptions, ByVal vialSortOrder As SortOrder)
            _rackSortOrder = SortOrder.None
            _sortingMode = sortingMode
            _sortOrder = vialSortOrder
        End Sub

        ''' <summary>
        ''' Use this overload to group vials by rack before applying the vial sorting mode.
        ''' </summary>
        Public Sub New(ByVal rackSortOrder As SortOrder, ByVal vialSortingMode As VialSortByOptions, ByVal vialSortOrder As SortOrder)
            _rackSortOrder = rackSortOrder
            _sortingMode = vialSortingMode
            _sortOrder = vialSortOrder
        End Sub


        Private Shared Function IsPositiveInteger(ByVal numericString As String) As Boolean
            ' Surrounding spaces are ignored, and the empty string is rejected. The test accepts
            ' only the digits 0 to 9, so "007" and " 12 " pass, while "-3" and "1.5" fail.
            numericString = numericString.Trim()
            If numericString.Length = 0 Then
                Return False
            End If
            Dim characters As Char() = numericString.ToCharArray

            For index As Integer = 0 To characters.GetUpperBound(0)
                If (characters(index) < "0"c Or characters(index) > "9"c) Then
                    Return False
                End If
            Next

            Return True
        End Function

        Private Sub SplitName(ByVal name As String, ByRef letter As String, ByRef number As Integer)
            ' Splits a name into a letter part and a number part. "A12" gives "A" and 12. "12"
            ' starts with a digit, so the letter becomes "z" and the whole name is parsed, giving
            ' 12. "AB3" has a non-numeric remainder, so it gives the letter "AB3" and
            ' Integer.MaxValue. An empty name makes Substring throw.
            letter = name.Substring(0, 1)
            If IsPositiveInteger(letter) Then
                letter = "z"
            Else
                name = name.Substring(1)
            End If
            If IsPositiveInteger(name) Then
                number = CInt(name)
            Else
                number = Integer.MaxValue
                letter = letter & name
            End If
        End Sub

        Private Function SortByLettersCompare(ByVal vial1 As Vial, ByVal vial2 As Vial) As Integer
            Dim letter1 As String = Nothing
            Dim letter2 As String = Nothing
            Dim number1, number2 As Int32

            SplitName(vial1.Name, letter1, number1)
            SplitName(vial2.Name, letter2, number2)

            ' Only the letter parts count, compared case-insensitively, so "a5" and "A9" are equal
            ' here and fall back to SortIndex.
            Return [String].Compare(letter1, letter2, True)
        End Function

        Private Function SortByNumbersCompare(ByVal vial1 As Vial, ByVal vial2 As Vial) As Integer
            Dim letter1 As String = Nothing
            Dim letter2 As String = Nothing
            Dim number1, number2 As Int32

            SplitName(vial1.Name, letter1, number1)
            SplitName(vial2.Name, letter2, number2)

            ' Names whose remainder is not numeric get Integer.MaxValue as their number and so
            ' sort after numeric ones.
            Return number1 - number2
        End Function

        Private Function SortByLettersAndNumbersCompare(ByVal vial1 As Vial, ByVal vial2 As Vial) As Integer
            Dim letter1 As String = Nothing
            Dim letter2 As String = Nothing
            Dim number1, number2 As Int32

            SplitName(vial1.Name, letter1, number1)
            SplitName(vial2.Name, letter2, number2)

            Dim compare As Int32 = [String].Compare(letter1, letter2, True)
            ' Letters decide first, and the numbers break ties only within the same letter group,
            ' so "A2" precedes "A10" and "B1".
            If compare = 0 Then
                compare = number1 - number2
            End If

            Return compare
        End Function
        Private Function SortByDisplayNameCompare(ByVal vial1 As Vial, ByVal vial2 As Vial) As Integer
            ' The integer test looks at the display names, but two vials of the same kind are then
            ' ordered by the parts of their Name, not of their display name.
            Dim vial1Integer As Boolean = IsPositiveInteger(vial1.DisplayNameWithoutRackId)
            Dim vial2Integer As Boolean = IsPositiveInteger(vial2.DisplayNameWithoutRackId)

            'Both names or both just integers: compare letters and numbers
            If vial1Integer = vial2Integer Then
                Return SortByLettersAndNumbersCompare(vial1, vial2)
            End If

            'Display names that are just numbers are sorted before other names
            If vial1Integer = True Then
                Return -1
            Else
                Return 1
            End If
        End Function


        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim result As Int32 = 0

            Dim vial1 As Vial = CType(x, Vial)
            Dim vial2 As Vial = CType(y, Vial)

            ' When the racks differ, the rack comparison decides alone and the vial sorting mode
            ' and SortIndex are never consulted.
            If _rackSortOrder <> SortOrder.None Then
                result = String.Compare(vial1.Rack.RackPositionId, vial2.Rack.RackPositionId, True)

                If result <> 0 Then
                    ' racks is not identical => ignore vial sorting mode
                    If _rackSortOrder = SortOrder.Descending Then
                        Return 0 - result
                    Else
                        Return result
                    End If
                End If
            End If

            Select Case _sortingMode

                Case VialSortByOptions.AsDefined
                    result = vial1.DefinitionOrder - vial2.DefinitionOrder
                Case VialSortByOptions.ByLetters
                    result = SortByLettersCompare(vial1, vial2)
                Case VialSortByOptions.ByNumbers
                    result = SortByNumbersCompare(vial1, vial2)
                Case VialSortByOptions.ByRows
                    ' ByRows compares the Y centres and ByColumns the X centres, both in the
                    ' anchor's coordinates.
                    result = vial1.Y - vial2.Y
                Case VialSortByOptions.ByColumns
                    result = vial1.X - vial2.X
                Case VialSortByOptions.ByUsableVolume
                    result = vial1.UsableVolume - vial2.UsableVolume
                Case VialSortByOptions.ByLettersAndNumbers
                    result = SortByLettersAndNumbersCompare(vial1, vial2)
                Case VialSortByOptions.ByContent
                    result = [String].Compare(vial1.Content, vial2.Content, True)
                Case VialSortByOptions.ByAngle
                    ' The angles are Single values, so only the sign of their difference is kept
                    ' as the -1, 0 or 1 result.
                    result = Math.Sign(vial1.Angle - vial2.Angle)
                Case VialSortByOptions.ByDisplayName
                    result = SortByDisplayNameCompare(vial1, vial2)
            End Select

            ' Ties, including any mode not listed above, fall back to SortIndex without the
            ' descending flip. For example, with Descending order and sort indexes 3 and 5, the
            ' result is -2, so index 3 still comes first.
            If result = 0 Then
                result = vial1.SortIndex - vial2.SortIndex
            Else
                If _sortOrder = SortOrder.Descending Then
                    Return 0 - result
                End If
            End If

            Return result
        End Function

    End Class

End Class
