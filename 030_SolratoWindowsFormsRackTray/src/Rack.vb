Imports System.IO
Imports System.Drawing.Imaging

Public Class Rack
    Implements ICloneable
    'main fields
    Protected Const DEFAULT_SAMPLERACK_ARCANGLE As Single = 343.0F 'default arc angle for sample racks
    Protected Const DEFAULT_REAGENTSTATION_ARCANGLE As Single = 15.0F 'default arc angle for reagent stations
    ''' <summary>
    ''' SetupRackDefaultValues applies the arc and radius defaults only when the file leaves
    ''' them zero.
    ''' </summary>
    Protected Const DEFAULT_RADIUS As Integer = 5800
    'default radius for circular graphic rack
    Protected Const DEFAULT_CENTERRADIUS As Integer = 600
    'default center radius for circular graphic rack
    Protected Const REAGENTBLOCK_CENTERANGLE As Integer = 270
    'center angle for the reagentblock within a circular reagent station graphic rack


    Protected myVialTypeHashtable As New Hashtable
    'all vialtypes (VialType instances) used by this rack
    Protected myVialArray As New ArrayList
    'list of vials of the rack (Vial instances)
    Protected myVials As New Vials
    'the vials collection. It is updated after each modification of the vial list in the 'myVialArray' array
    Protected myVialNameLookupHashtable As Hashtable
    'vialname lookup hashtable (key is vialname, value is Vial instance)
    Protected myRackLabelsArray As New ArrayList
    'list of rack labels (RackLabel instances) that are part of the rack
    Protected myGraphicsArray As New ArrayList
    'list of graphics (objects derived from GraphicBase) that are part of the rack
    Protected myFileName As String
    'full path rack filename
    Protected myName As String
    'rack name
    Protected myIdNumber As Integer
    'rack ID number (currently only used for the S51 reagent station to identify different types of blocks)
    Protected myColor As Color
    'color to use while drawing
    Protected myUserDefinedId As String
    'any user defined id
    Protected myWellName As String
    'default displayname of the vials of the rack (default is "Vial")
    Protected myUseGraphicsVials As Boolean
    'true if vials are defined only in the GRAPHICS-section of the rack file
    Protected myRackPositionId As String
    'prefix used by vial names
    Protected myTag As Object
    'user information
    Protected myEmptyPlaceholder As Boolean
    'true if rack is an empty rack placeholder
    Protected myToStringValue As String
    'value to use by the ToString method
    Protected myEnableVialVolumeOveruseProtection As Boolean
    'true to enable vial volume overuse protection (default)
    Protected myLocked As Boolean
    ''' <summary>
    ''' Set only when the rack file has a [MIX] section.
    ''' </summary>
    Protected mySupportsMixVials As Boolean
    Protected myIncludeRackIdInVialDisplayNames As Boolean
    ''' <summary>
    ''' True switches display-name searches from vial names to the mapped display names.
    ''' </summary>
    Protected myIsVialDisplayNamesDefined As Boolean


    'additional fields for circular racks fields
    Protected myArcAngle As Single
    'arc angle of rack
    Protected myRadiusCentiMillimeter As Integer
    'radius of the rack used for layout (visual center of the rack)
    Protected myCenterRadiusCentiMillimeter As Integer
    'radius of the center of the rack (circle of vials)
    Protected myCircularRack As Boolean
    'true if circular rack


    'additional fields for rectangular racks
    Protected mySymmetricSettings As SymmetricSettings
    'Contains symmetric settings information for racks that are symmetric


    'RackTray and rack default fields
    Protected myRackType As RackType = RackType.Unknown
    'rack type

    'CentiMillimeter (logic) coordinate properties (the logic origo is (0,0). x to the right and y downwards)
    Protected myCentiMillimeterOriginalLocation As Point
    'contains the site number in the RackTray scaled ( = site number * density)
    Protected myCentiMillimeterRectangle As Rectangle
    'used for layout
    Protected myCentiMillimeterOrigoOffset As Point
    '(0,0) corresponds to the layout coordinates of myCentiMillimeterRectangle.Location + myCentiMillimeterOrigoOffset


    'internal events fields
    Friend Event RedrawRack(ByVal rack As Rack, ByVal contentChanged As Boolean)
    Friend Event RedrawVial(ByVal vial As Vial, ByVal redrawSelectionArea As Boolean)
    ''' <summary>
    ''' The ByRef parameters let the tray answer; with no handler, RackTray stays Nothing and
    ''' availability stays True.
    ''' </summary>
    Friend Event CheckIfUsedInRackTray(ByRef rackTray As RackTray)
    Friend Event CheckIfRackIsAvailable(ByVal rack As Rack, ByRef isAvailable As Boolean)


#Region " Public class/instance properties, methods and events "

    'file and name properties
    Public ReadOnly Property FileName() As String
        Get
            FileName = myFileName
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Name = myName
        End Get
    End Property

    Public ReadOnly Property ShortName() As String
        Get
            ' Empty when no file has been loaded.
            ShortName = System.IO.Path.GetFileNameWithoutExtension(myFileName).ToUpper
        End Get
    End Property

    Public ReadOnly Property WellName() As String
        Get
            WellName = myWellName
        End Get
    End Property

    Public ReadOnly Property IdNumber() As Integer
        Get
            IdNumber = myIdNumber
        End Get
    End Property

    Public Property UserDefinedId() As String
        Get
            UserDefinedId = myUserDefinedId
        End Get
        Set(ByVal Value As String)
            myUserDefinedId = Value
        End Set
    End Property

    Public ReadOnly Property RackType() As RackType
        Get
            RackType = myRackType
        End Get
    End Property

    Public Property Locked() As Boolean
        Get
            Locked = myLocked
        End Get
        Set(ByVal Value As Boolean)
            myLocked = Value
        End Set
    End Property

    Public Property RackPositionId() As String
        Get
            RackPositionId = myRackPositionId
        End Get
        Set(ByVal Value As String)
            ' Upper-cased because IsVialPresent compares it with upper-cased names. Setting
            ' Nothing throws.
            myRackPositionId = Value.ToUpper
        End Set
    End Property

    Public Property Tag() As Object
        Get
            Tag = myTag
        End Get
        Set(ByVal Value As Object)
            myTag = Value
        End Set
    End Property

    Public ReadOnly Property RackTray() As RackTray
        Get
            ' The property's own return value is passed ByRef and stays Nothing unless a tray
            ' handling the event sets it. Clear and LoadRackFile use this to decide whether
            ' layout fields are kept.
            RaiseEvent CheckIfUsedInRackTray(RackTray)
        End Get
    End Property

    Public ReadOnly Property IsSymmetric() As Boolean
        Get
            If mySymmetricSettings Is Nothing Then
                Return False
            Else
                Return mySymmetricSettings.Enable
            End If
        End Get
    End Property

    Public ReadOnly Property ColumnCount() As Integer
        Get
            'only valid for symmetric racks
            If mySymmetricSettings Is Nothing = False Then
                ' Settings exist but are disabled: MaxColumn is -1, so this returns 0 rather
                ' than -1.
                Return mySymmetricSettings.MaxColumn + 1
            End If
            Return -1
        End Get
    End Property

    Public ReadOnly Property RowCount() As Integer
        Get
            'only valid for symmetric racks
            If mySymmetricSettings Is Nothing = False Then
                ' Disabled settings give MaxRow -1, so this returns 0 rather than -1.
                Return mySymmetricSettings.MaxRow + 1
            End If
            Return -1
        End Get
    End Property

    Public ReadOnly Property Vials() As Vials
        Get
            Vials = myVials
        End Get
    End Property

    Public ReadOnly Property CentiMillimeterRectangle() As Rectangle
        'defines the location and size of the rack
        Get
            ' Rectangle is a structure, so callers always get a copy.
            Dim rect As New Rectangle(myCentiMillimeterRectangle.Location, myCentiMillimeterRectangle.Size)
            CentiMillimeterRectangle = rect
        End Get
    End Property

    Public ReadOnly Property XOrigo() As Integer
        Get
            'return value: origo in x direction, given in layout mm's
            Return myCentiMillimeterRectangle.X + myCentiMillimeterOrigoOffset.X
        End Get
    End Property

    Public ReadOnly Property YOrigo() As Integer
        Get
            'return value: origo in y direction, given in layout mm's
            Return myCentiMillimeterRectangle.Y + myCentiMillimeterOrigoOffset.Y
        End Get
    End Property

    Public Property ToStringValue() As String
        Get
            Return myToStringValue
        End Get
        Set(ByVal Value As String)
            myToStringValue = Value
        End Set
    End Property

    Public Property EnableVialVolumeOveruseProtection() As Boolean
        Get
            Return myEnableVialVolumeOveruseProtection
        End Get
        Set(ByVal Value As Boolean)
            myEnableVialVolumeOveruseProtection = Value
        End Set
    End Property

    Public ReadOnly Property SupportsMixVials() As Boolean
        Get
            Return mySupportsMixVials
        End Get
    End Property

    Public Property IncludeRackIdInVialDisplayNames() As Boolean
        Get
            Return myIncludeRackIdInVialDisplayNames
        End Get
        Set(ByVal Value As Boolean)
            myIncludeRackIdInVialDisplayNames = Value
        End Set
    End Property

#End Region ' " Public class/instance properties, methods and events "

#Region " Internal properties, methods and events "
    Friend ReadOnly Property RadiusCentiMillimeter() As Integer
        Get
            Return myRadiusCentiMillimeter
        End Get
    End Property

    Friend ReadOnly Property ArcAngle() As Single
        Get
            Return myArcAngle
        End Get
    End Property

#End Region ' Internal properties, methods and events


#Region " Public class/instance constructors, methods and events "
    Public Sub New()
        'Default constructor. No RackType defined.
        Clear()
    End Sub

    Public Sub New(ByVal rackType As RackType)
        Clear()
        'create an empty rack (default constructor) and setup the default and requested values
        myName = "[None]"
        myRackType = rackType
        'setup default values based on myRackPositionId and myRackType (circular rack etc)
        Call SetupRackDefaultValues()
    End Sub

    Public Sub New(ByVal rackType As RackType, ByVal centiMillimeterRectangle As Rectangle)
        Me.New(rackType)
        Dim origoOffset As Point
        ' The origo is the rectangle center: 1000 x 600 gives (500, 300).
        origoOffset = New Point(centiMillimeterRectangle.Width \ 2, centiMillimeterRectangle.Height \ 2)
        SetRackTraySite(centiMillimeterRectangle.Location, centiMillimeterRectangle, origoOffset)
    End Sub

    Public Sub New(ByVal rackFile As String)
        'if rackFile is a blank string: results in a #unknown rack (invalid rack instance)
        Load(rackFile)
    End Sub

    ''' <summary>
    ''' Adds to the target's lists without emptying them, so the target must be empty first;
    ''' Clone passes a new placeholder and LoadRackFile calls Clear. Layout fields are not
    ''' copied, so the target keeps its own site. The target's empty-placeholder flag is
    ''' overwritten with this rack's.
    ''' </summary>
    Public Sub CopyContentTo(ByVal rack As Rack)

        'copies all internal information about vials, racklabels, etc to 'rack'
        Dim anchorHashtable As Hashtable
        ' All vials of one range share one PositionAnchor. This map, used for both vials and
        ' labels, makes their copies share one cloned anchor too.
        anchorHashtable = New Hashtable(17) 'key: original anchor, value: clone

        If rack.IsAvailable = False Then
            Throw New RackTrayException(RackTrayExceptionType.RackIsNotAvailableAndCannotBeChanged)
        End If
        ' An Unknown target accepts any type; otherwise the types must be equal.
        If rack.myRackType <> RackType.Unknown And rack.myRackType <> myRackType Then
            Throw New RackTrayException(RackTrayExceptionType.RackTypeMismatch)
        End If

        ' Hashtable.Clone is shallow, so both racks share the same VialType instances.
        rack.myVialTypeHashtable = CType(myVialTypeHashtable.Clone, Hashtable)

        With rack

            'add vials
            Dim anchor As PositionAnchor
            Dim vial As Vial
            Dim vialClone As Vial
            For Each vial In myVialArray
                anchor = CType(anchorHashtable(vial.PositionAnchor), PositionAnchor)
                If anchor Is Nothing Then
                    anchor = vial.PositionAnchor.Clone
                    anchor.Rack = rack
                    anchorHashtable.Add(vial.PositionAnchor, anchor)
                End If
                vialClone = vial.Clone
                vialClone.SetRack(rack)
                vialClone.PositionAnchor = anchor
                .myVialArray.Add(vialClone)
            Next
            rack.myVials = New Vials(rack.myVialArray)

            Dim rackLabel As RackLabel
            Dim rackLabelClone As RackLabel
            For Each rackLabel In myRackLabelsArray
                anchor = CType(anchorHashtable(rackLabel.PositionAnchor), PositionAnchor)
                If anchor Is Nothing Then
                    anchor = rackLabel.PositionAnchor.Clone
                    anchor.Rack = rack
                    anchorHashtable.Add(rackLabel.PositionAnchor, anchor)
                End If
                rackLabelClone = rackLabel.Clone
                rackLabelClone.PositionAnchor = anchor
                .myRackLabelsArray.Add(rackLabelClone)
            Next

            ' ArrayList.Clone is shallow, so the graphic objects are shared.
            .myGraphicsArray = CType(myGraphicsArray.Clone, ArrayList)

            ' This is the same SymmetricSettings object, not a copy; disabling it for one rack
            ' disables it for both.
            .mySymmetricSettings = mySymmetricSettings

            'fields
            .myFileName = myFileName
            .myName = myName
            .myIdNumber = myIdNumber
            .myColor = myColor
            .myUserDefinedId = myUserDefinedId
            .myWellName = myWellName
            .myUseGraphicsVials = myUseGraphicsVials
            .myTag = myTag
            .myEmptyPlaceholder = myEmptyPlaceholder
            .myToStringValue = myToStringValue
            .myEnableVialVolumeOveruseProtection = myEnableVialVolumeOveruseProtection
            .myLocked = myLocked
            .mySupportsMixVials = mySupportsMixVials
            .myIncludeRackIdInVialDisplayNames = myIncludeRackIdInVialDisplayNames
            .myIsVialDisplayNamesDefined = myIsVialDisplayNamesDefined

            'circular rack shape
            .myRadiusCentiMillimeter = myRadiusCentiMillimeter
            .myCenterRadiusCentiMillimeter = myCenterRadiusCentiMillimeter
            .myArcAngle = myArcAngle
            .myCircularRack = myCircularRack

            'layout
            .myRackPositionId = myRackPositionId
            .myRackType = myRackType

        End With

        rack.FireRedrawRack(True)

    End Sub

    Public Function Clone() As Rack
        ' The placeholder already carries this rack's type and layout, so the type check in
        ' CopyContentTo passes.
        Clone = CreateEmptyPlaceholder()
        CopyContentTo(Clone)
    End Function

    Friend Function CreateEmptyPlaceholder() As Rack
        'used by clone and to create 'empty rack' placeholders
        Dim rack As New Rack
        rack.UpdateEmptyRackToType(Me)
        rack.myEmptyPlaceholder = True
        Return rack
    End Function

    Friend Sub UpdateEmptyRackToType(ByVal templateRack As Rack)
        'converts a rack that is empty to an empty rack of a certain rack type
        'should be used by the RackEntry 
        If IsEmpty() = False Then
            Throw New RackTrayException(RackTrayExceptionType.CannotChangeTypeOfNonEmptyRack)
        End If
        'this is not a clone, so common file information etc is left, only layout information is changed
        '(layout information is the things between the following With and End With lines)
        With templateRack
            'layout information
            myRackType = .myRackType
            myCentiMillimeterOriginalLocation = .myCentiMillimeterOriginalLocation
            'These three fields could be overwritten by the rack tray
            'but the rack tray can only keep track of one rack per site and the RackCollectionMethods
            'Sort and RackTrayRearranged can change the site with a couple of hundred racks, thus
            'a cache like this is a useful feature (otherwise each rack type change would require
            'the rack tray to be rearranged from the beginning)
            myCentiMillimeterRectangle = .myCentiMillimeterRectangle
            myCentiMillimeterOrigoOffset = .myCentiMillimeterOrigoOffset
            myArcAngle = .myArcAngle
            myRadiusCentiMillimeter = .myRadiusCentiMillimeter
            myCenterRadiusCentiMillimeter = .myCenterRadiusCentiMillimeter
            myCircularRack = .myCircularRack
            myRackPositionId = .myRackPositionId

        End With
    End Sub

    ''' <summary>
    ''' Throws when the rack is unavailable. Layout fields survive only while the rack is in a
    ''' RackTray. Ends with a content-changed redraw.
    ''' </summary>
    Public Sub Clear()
        'deletes all values (not the lock setting and the location info and graphics vials set in the rack file)
        If IsAvailable() = False Then
            Throw New RackTrayException(RackTrayExceptionType.RackIsNotAvailableAndCannotBeChanged)
        End If
        'clear the content
        myVialTypeHashtable.Clear()
        myVialArray.Clear()
        myVials = New Vials(myVialArray)
        myVialNameLookupHashtable = Nothing
        mySymmetricSettings = Nothing
        myRackLabelsArray.Clear()
        myGraphicsArray.Clear()
        'delete values
        myFileName = ""
        myName = "#Unknown"
        myIdNumber = 0
        myColor = Color.LightGray
        myUserDefinedId = ""
        myWellName = "Vial"
        myUseGraphicsVials = False
        myTag = Nothing
        myEmptyPlaceholder = False
        myToStringValue = Nothing
        myEnableVialVolumeOveruseProtection = True
        myLocked = False
        mySupportsMixVials = False
        myIncludeRackIdInVialDisplayNames = True
        myIsVialDisplayNamesDefined = False

        If Me.RackTray Is Nothing Then
            'the following values does not change if the rack is used
            'by the RackTray and the RackTray does not reset 
            'these values (only ClearContent is allowed) until the 'rack'
            'is an empty place holder (calls UpdateEmptyRackToType)
            myRackPositionId = ""
            myRackType = RackType.Unknown
            myCentiMillimeterRectangle = Rectangle.Empty
            myCentiMillimeterOrigoOffset = Point.Empty
            myRadiusCentiMillimeter = 0
            myCenterRadiusCentiMillimeter = 0
            myArcAngle = 0.0F
            myCircularRack = False
        End If

        FireRedrawRack(True)

    End Sub

    ''' <summary>
    ''' The vial list is kept and only each vial's content is cleared; no rack redraw is raised
    ''' here.
    ''' </summary>
    Public Sub ClearContent()
        'deletes all the vials
        Dim vial As Vial
        For Each vial In myVialArray
            vial.Clear()
        Next
    End Sub

    Private Function GetVialType(ByVal vialIdString As String) As VialType
        vialIdString = vialIdString.ToUpper
        GetVialType = CType(myVialTypeHashtable(vialIdString), VialType)
        If GetVialType Is Nothing Then
            GetVialType = New VialType(vialIdString)
            myVialTypeHashtable.Add(vialIdString, GetVialType)
        End If
    End Function

    Public Sub Load(ByVal rackFileName As String)
        LoadRackFile(rackFileName, False)
    End Sub

    Public Sub LoadAndCheckSyntax(ByVal rackFileName As String)
        'for debugging purposes
        LoadRackFile(rackFileName, True)
    End Sub

    ''' <summary>
    ''' When the point is outside the rack, vial keeps whatever value the caller passed.
    ''' </summary>
    Public Function HitTest(ByVal scale As Scale, ByVal pixelPoint As Point, ByRef vial As Vial) As Boolean
        'return value: true if the point is in the rack, false otherwise
        'vial: the vial found (or Nothing if not found)
        'hittest: performs a hittest for a given point (pixelPoint). The point is given in relation to the rack's RackTraySite(x,y)-coordinates
        'scale: used to convert the point and vials to pixel coordinates
        Dim vialEnum As IEnumerator

        'check if in rack
        If IsPointInRack(scale, pixelPoint) = False Then Return False

        ' Vials are tested in list order and the first hit wins. A point in the rack but on no
        ' vial returns True with vial set to Nothing.
        vialEnum = myVialArray.GetEnumerator
        While vialEnum.MoveNext
            vial = CType(vialEnum.Current, Vial)
            If vial.HitTest(scale, pixelPoint) Then
                Return True
            End If
        End While
        vial = Nothing
        Return True
    End Function

    Public Function PixelToCentimillimeter(ByVal x As Integer, ByVal y As Integer) As Point
        'returns the centimillimeter coordinates corresponding to the given pixel coordinates
        Dim scale As Scale
        Dim tray As RackTray = Me.RackTray
        If tray Is Nothing Then Throw New RackTrayException(RackTrayExceptionType.RackIsNotUsedInARackTray)
        scale = tray.GetMyScale(Nothing)
        ' Origin at the rack origo, so the result is relative to XOrigo/YOrigo.
        scale.SetRelativeOrigo(XOrigo, YOrigo)
        Return scale.Pixels2CentiMillimeter(New Point(x, y))
    End Function

    Public Function GetVial(ByVal name As String) As Vial
        'Returns the vial corresponding to 'name'. Note: 'name' is case insensitive
        Dim vial As Vial = Nothing
        If IsVialPresent(name, vial) Then
            Return vial
        End If
        Throw New RackTrayException(RackTrayExceptionType.VialNotPresentInRackTray, name)
    End Function

    Public Function IsVialPresent(ByVal name As String) As Boolean
        'return value: True if vial 'name' is present.
        'check if the vial is present in the rack (see isVialPresent(name, vial))
        Dim vial As Vial = Nothing
        Return IsVialPresent(name, vial)
    End Function

    Public Function IsVialPresent(ByVal name As String, ByRef vialWithName As Vial) As Boolean
        'return value: True if vial 'name' is present and 'vialWithName' then contains a reference to the Vial instance with name 'name'
        '               Otherwise False and 'vial' = Nothing
        'check if 'name' is present in the rack. It is only checked if the vial name matches.
        'If an invalid vialname belonging to another rack, but with the same system (R3,T21 etc) is used the vial is considered not present.
        Dim vial As Vial
        ' The lookup is built on first use and dropped only by Clear. Duplicate vial names
        ' make Add throw here.
        If myVialNameLookupHashtable Is Nothing Then
            'create lookup hashtable
            myVialNameLookupHashtable = New Hashtable(myVialArray.Count)
            For Each vial In myVialArray
                myVialNameLookupHashtable.Add(vial.Name.ToUpper, vial)
            Next
        End If

        'vial names may be given with or without the rack position id prefix
        name = name.ToUpper 'vialnames are not case sensitive
        ' The RackPositionId setter keeps it upper-case to match the upper-cased name. Example
        ' with "R1": "r1a3" becomes "A3". The prefix is stripped whenever it matches, so a
        ' vial whose own name starts with it is found only with the prefix written in front.
        ' An empty prefix strips nothing.
        If name.StartsWith(myRackPositionId) Then
            'strip off the 'R1' part of  'myRackPositionId,vialname'
            name = name.Substring(myRackPositionId.Length)
        End If

        If myVialNameLookupHashtable.ContainsKey(name) Then
            'fetch the vial
            vialWithName = CType(myVialNameLookupHashtable(name), Vial)
            Return True 'found
        Else
            vialWithName = Nothing
            Return False 'not found
        End If
    End Function

    Public Function IsVialWithTagPresent(ByVal tagInteger As Integer, ByRef vialWithTag As Vial) As Boolean
        'return value: True. Set vialWithTag to the vial instance with the given tag integer
        '              False. Set vialWithTag to nothing

        Dim vial As Vial
        For Each vial In myVialArray
            ' Only a boxed Integer tag matches; a Long or a string holding the same number
            ' does not.
            If TypeOf vial.Tag Is Integer AndAlso CType(vial.Tag, Integer) = tagInteger Then
                vialWithTag = vial
                Return True
            End If
        Next

        vialWithTag = Nothing
        Return False
    End Function

    Public Function IsVialWithTagPresent(ByVal tagString As String, ByRef vialWithTag As Vial) As Boolean
        'return value: True. Set vialWithTag to the vial instance with the given tag string
        '              False. Set vialWithTag to nothing

        Dim vial As Vial
        For Each vial In myVialArray
            If TypeOf vial.Tag Is String AndAlso CType(vial.Tag, String) = tagString Then
                vialWithTag = vial
                Return True
            End If
        Next

        vialWithTag = Nothing
        Return False
    End Function

    Public Function IsVialWithTagPresent(ByVal tag As Object, ByRef vialWithTag As Vial) As Boolean
        'return value: True. Set vialWithTag to the vial instance with the given tag object
        '              False. Set vialWithTag to nothing

        Dim vial As Vial
        For Each vial In myVialArray
            ' This is reference identity. An Integer passed directly is boxed into a new
            ' object and does not match the vial's tag.
            If vial.Tag Is tag Then
                vialWithTag = vial
                Return True
            End If
        Next

        vialWithTag = Nothing
        Return False
    End Function

    Public Function IsVialWithDisplayNamePresent(ByVal displayName As String, ByRef vialWithDisplayName As Vial) As Boolean
        'return value: True: Set vialWithDisplayName to the vial instance with the given display name
        '              False: Set vialWithDisplayName to nothing
        Return IsVialWithDisplayNamePresent(displayName, myIncludeRackIdInVialDisplayNames, vialWithDisplayName)
    End Function

    Public Function IsVialWithDisplayNamePresent(ByVal displayName As String, ByVal includeRackId As Boolean, ByRef vialWithDisplayName As Vial) As Boolean
        'return value: True: Set vialWithDisplayName to the vial instance with the given display name
        '              False: Set vialWithDisplayName to nothing
        'includeRackId=true: a leading rack id is cut off the displayName before searching

        'cut off the rackId
        If includeRackId AndAlso displayName.StartsWith(myRackPositionId) Then
            displayName = displayName.Substring(myRackPositionId.Length).Trim
        End If

        If myIsVialDisplayNamesDefined Then
            Dim vial As Vial
            For Each vial In myVialArray
                If String.Compare(vial.DisplayNameWithoutRackId, displayName, True) = 0 Then
                    vialWithDisplayName = vial
                    Return True
                End If
            Next

            vialWithDisplayName = Nothing
            Return False
        Else
            ' Without mapped display names the display name is the vial name, so the name
            ' lookup is used; it strips the prefix again if it is still there.
            Return IsVialPresent(displayName, vialWithDisplayName)
        End If
    End Function

    Public Function IsAvailable() As Boolean
        'return value: True if available
        Dim retVal As Boolean = True

        ' Stays True unless a CheckIfRackIsAvailable handler sets it False; with no handler
        ' attached the rack is available.
        RaiseEvent CheckIfRackIsAvailable(Me, retVal)
        Return retVal

    End Function

    Public Function IsEmpty() As Boolean
        'return value: true if empty rack (has no vials)
        IsEmpty = (myVialArray.Count = 0)
    End Function

    Public Function IsUsed() As Boolean
        'return value: True if any vial is used
        Dim vial As Vial
        For Each vial In myVialArray
            If vial.IsUsed Then Return True
        Next
        Return False
    End Function

    Public Function GetVialWithTag(ByVal tagInteger As Integer) As Vial
        'get the vial whose tag integer value matches
        'if no such vial is found: an Exception is thrown

        Dim vial As Vial = Nothing
        If IsVialWithTagPresent(tagInteger, vial) Then
            Return vial
        Else
            Throw New RackTrayException(RackTrayExceptionType.NoVialMatchingCriteria)
        End If
    End Function

    Public Function GetVialWithTag(ByVal tagString As String) As Vial
        'get the vial whose tag string value matches
        'if no such vial is found: an Exception is thrown

        Dim vial As Vial = Nothing
        If IsVialWithTagPresent(tagString, vial) Then
            Return vial
        Else
            Throw New RackTrayException(RackTrayExceptionType.NoVialMatchingCriteria)
        End If
    End Function

    Public Function GetVialWithTag(ByVal tag As Object) As Vial
        'get the vial whose tag object matches
        'if no such vial is found: an Exception is thrown

        Dim vial As Vial = Nothing
        If IsVialWithTagPresent(tag, vial) Then
            Return vial
        Else
            Throw New RackTrayException(RackTrayExceptionType.NoVialMatchingCriteria)
        End If
    End Function

    Public Function GetVialWithDisplayName(ByVal displayName As String) As Vial
        'get the vial whose display name matches
        'if no such vial is found: an Exception is thrown

        Dim vial As Vial = Nothing
        If IsVialWithDisplayNamePresent(displayName, vial) Then
            Return vial
        Else
            Throw New RackTrayException(RackTrayExceptionType.NoVialMatchingCriteria)
        End If
    End Function

    Public Function ContainsLockedVials() As Boolean
        Return myVials.ContainsLockedVials
    End Function


    Public Sub Draw(ByVal graphics As Graphics, ByVal pixelRectangle As Rectangle, ByVal drawLabels As Boolean, ByRef usedSpace As Size)
        'drawLabels: true if draw rack labels, false otherwise
        'graphics.PageUnit is set by the calling module (the Control that will draw the rack on itself)

        'create a temporary scale (that maps CentiMillimeter to Pixel coordinates)
        'the Scale will keep the graphics handle so it will draw to the handle (or the control)
        Dim scale As New Scale(pixelRectangle, myCentiMillimeterRectangle.Size, graphics)
        ' This origin maps the rack's layout location to the top-left of pixelRectangle.
        scale.SetRelativeOrigo(-myCentiMillimeterRectangle.X, -myCentiMillimeterRectangle.Y)

        'draw the rack
        Draw(scale, drawLabels)

        ' usedSpace comes from the scale's mapping of the rack rectangle, not from the
        ' rectangle passed in.
        pixelRectangle = scale.CentiMillimeter2Pixels(myCentiMillimeterRectangle)

        'usedSpace is set to the pixel size of the area used by the rack
        usedSpace = pixelRectangle.Size

    End Sub

    ''' <summary>
    ''' The caller owns the returned Metafile and must dispose it. The first metafile is drawn
    ''' only to learn usedSpace at pixelSize, then discarded. The second is created at usedSpace
    ''' so the result holds no unused area.
    ''' </summary>
    Public Function CreateMetaFile(ByVal refGraphics As Graphics, ByVal pixelSize As Size, ByRef usedSpace As Size) As Metafile
        'used for hicopying
        Dim rect As Rectangle
        Dim metaFileGraphics As Graphics
        Dim metaFile As Metafile
        'determine used space
        rect = New Rectangle(0, 0, pixelSize.Width, pixelSize.Height)
        ' While the HDC is held, refGraphics must not be used for drawing. It is released in
        ' Finally even when drawing throws.
        Dim hdc As IntPtr = refGraphics.GetHdc()
        Try
            metaFile = New Metafile(hdc, rect, MetafileFrameUnit.Pixel)
            metaFileGraphics = Graphics.FromImage(metaFile)
            Me.Draw(metaFileGraphics, rect, True, usedSpace)
            metaFileGraphics.Dispose()
            metaFile.Dispose()

            'draw rack
            rect = New Rectangle(0, 0, usedSpace.Width, usedSpace.Height)
            metaFile = New Metafile(hdc, rect, MetafileFrameUnit.Pixel)
            metaFileGraphics = Graphics.FromImage(metaFile)
            Me.Draw(metaFileGraphics, rect, True, usedSpace)
            metaFileGraphics.Dispose()
        Finally
            refGraphics.ReleaseHdc(hdc)
        End Try

        Return metaFile
    End Function

    ''' <summary>
    ''' Needles sit at multiples of NeedleSpacing from relativeVial along the fork orientation.
    ''' Every needle must land on a vial or in its enlarged zone (half a diameter around a
    ''' circular vial, 1 mm around another), or VialMissedByNeedle is thrown and nothing is
    ''' returned. Example: 3 horizontal needles, spacing 900, relativeVial at (1000, 2000) test
    ''' (1900, 2000) and (2800, 2000). NumberOfNeedles must be at least 1, since retVal(0) is
    ''' always written. The first vial in list order containing a point is taken, else the
    ''' first whose enlarged zone contains it.
    ''' </summary>
    Public Function GetVialsAffectedByNeedles(ByVal relativeVial As Vial, ByVal needles As NeedlesConfiguration) As Vial()
        'returns an array of vials that will be affected by the given set of needles
        'positioned over the vial 'relativeVial'

        Dim retVal(needles.NumberOfNeedles - 1) As Vial
        Dim needlePos, needleOffset As Point
        Dim vial As Vial
        Dim i As Integer
        Dim vialRectangle As Rectangle
        retVal(0) = relativeVial

        'we move the needle position (one needle at a time) and
        'test if the point hits any of the existing vials
        needlePos = New Point(relativeVial.X, relativeVial.Y)
        For i = 1 To needles.NumberOfNeedles - 1
            'calculate new needle position
            If needles.ForkOrientation = NeedleForkOrientation.Horizontal Then
                needleOffset = New Point(needles.NeedleSpacing, 0)
            Else
                needleOffset = New Point(0, needles.NeedleSpacing)
            End If
            needlePos.X += needleOffset.X
            needlePos.Y += needleOffset.Y

            'test for a vial here
            Dim newAffectedVial As Vial = Nothing
            For Each vial In myVialArray
                vialRectangle = vial.GetCentiMillimeterRectangle
                If vialRectangle.Contains(needlePos) Then
                    'vial hit
                    newAffectedVial = vial
                    Exit For
                End If

                'enlarge the detection zone of the vial
                If vial.IsCircular Then
                    vialRectangle.Inflate(vialRectangle.Width \ 2, vialRectangle.Height \ 2)
                Else
                    vialRectangle.Inflate(100, 100)
                End If

                If newAffectedVial Is Nothing AndAlso vialRectangle.Contains(needlePos) Then
                    newAffectedVial = vial
                End If
            Next

            If newAffectedVial Is Nothing Then
                'not enough vials found -> throw exception
                Throw New RackTrayException(RackTrayExceptionType.VialMissedByNeedle)
            Else
                retVal(i) = newAffectedVial
            End If
        Next

        Return retVal
    End Function

    Public Function GetSymmetricVialMatrix() As Vial(,)
        'get vials in one matrix (vials are assumed to be symmetrically placed in the rack)
        If Not (mySymmetricSettings Is Nothing) AndAlso mySymmetricSettings.Enable Then
            ' VB array bounds are upper indices, so the matrix is (MaxRow+1) x (MaxColumn+1),
            ' indexed (row, column). Cells without a vial stay Nothing.
            Dim matrix(mySymmetricSettings.MaxRow, mySymmetricSettings.MaxColumn) As Vial
            Dim vial As Vial
            For Each vial In myVialArray
                matrix(vial.Row, vial.Column) = vial
            Next

            Return matrix
        End If

        Throw New RackTrayException(RackTrayExceptionType.NotSupportedForAssymetricRacks)
    End Function

    Public Overrides Function ToString() As String
        If Not myToStringValue Is Nothing Then
            Return myToStringValue
        End If

        Return Name
    End Function
#End Region '" Public class/instance constructors, methods and events "

#Region " Friend class/instance constructors, methods and events "

#Region " Helper methods for the drawing methods "
    Private Sub CreateCircularSampleRackPaths(ByVal pixelRectangle As Rectangle, ByRef rackPath As Drawing2D.GraphicsPath, ByRef chamferPath As Drawing2D.GraphicsPath)
        'creates the two paths
        ' - rackPath 
        '       is the full rack path
        ' - chamferPath 
        '       is the path of inner border line of the rack
        rackPath = New Drawing2D.GraphicsPath
        rackPath.StartFigure()
        ' The arc is centered on 270 degrees, the top, since GDI+ angles run clockwise from
        ' the x axis. With 343 degrees the start is 270 + 17/2 = 278.5, leaving a 17-degree
        ' gap at the top.
        rackPath.AddArc(pixelRectangle, 270.0F + (360.0F - myArcAngle) / 2.0F, myArcAngle)
        ' Reversing makes the outer arc end at its start angle, on the right of the gap. The
        ' figure then runs on into the inner arc, which starts at 0 degrees on the right.
        rackPath.Reverse()
        Dim diameter As Integer = pixelRectangle.Width
        ' innerRadius is the pixel radius of the inner circle: half the pixel width, scaled by
        ' CenterRadius/Radius. Example: width 580 with 600 and 5800 gives 290*600/5800 = 30.
        ' Inflating by 30-290 = -260 then leaves a 60-pixel inner circle.
        Dim innerRadius As Integer = CInt(diameter / 2 * myCenterRadiusCentiMillimeter / myRadiusCentiMillimeter)
        ' Rectangle is a structure, so innerRect is a copy, and inflating it leaves
        ' pixelRectangle alone.
        Dim innerRect As Rectangle = pixelRectangle
        innerRect.Inflate(innerRadius - diameter \ 2, innerRadius - diameter \ 2)
        rackPath.AddArc(innerRect, 0.0F, 180.0F)
        rackPath.CloseFigure()

        chamferPath = New Drawing2D.GraphicsPath
        chamferPath.StartFigure()
        ' The chamfer path is the outline inset by 2 pixels and by half a degree at each end.
        ' Draw clips circular rack content to it and later strokes it.
        pixelRectangle.Inflate(-2, -2)
        chamferPath.AddArc(pixelRectangle, 270.0F + (360.0F - myArcAngle) / 2.0F + 0.5F, myArcAngle - 1.0F)
        chamferPath.Reverse()
        innerRect.Inflate(2, 2)
        chamferPath.AddArc(innerRect, 0.0F, 180.0F)
        chamferPath.CloseFigure()

    End Sub

    Private Sub CreateCircularReagentStationRackPaths(ByVal pixelRectangle As Rectangle, ByRef rackPath As Drawing2D.GraphicsPath, ByRef chamferPath As Drawing2D.GraphicsPath)
        'creates the two paths
        ' - rackPath 
        '       is the full rack path
        ' - chamferPath 
        '       is the path of inner border line of the rack

        rackPath = New Drawing2D.GraphicsPath
        rackPath.StartFigure()
        ' 15 degrees centered on the top gives a start of 270 - 7.5 = 262.5. Unlike the sample
        ' rack path, this arc is not reversed.
        rackPath.AddArc(pixelRectangle, 270.0F - myArcAngle / 2.0F, myArcAngle)

        Dim diameter As Integer = pixelRectangle.Width
        Dim innerRadius As Integer = CInt(diameter / 2 * myCenterRadiusCentiMillimeter / myRadiusCentiMillimeter)
        Dim innerRect As Rectangle = pixelRectangle
        ' This inner circle is 2 pixels smaller than the computed one.
        innerRect.Inflate(innerRadius - diameter \ 2 - 2, innerRadius - diameter \ 2 - 2)
        rackPath.AddArc(innerRect, 0.0F, 180.0F)
        rackPath.CloseFigure()

        chamferPath = New Drawing2D.GraphicsPath
        pixelRectangle.Inflate(-2, -2)
        chamferPath.StartFigure()
        chamferPath.AddArc(pixelRectangle, 270.0F - myArcAngle / 2.0F + 0.5F, myArcAngle - 1.0F)
        innerRect.Inflate(-2, -2)
        chamferPath.AddArc(innerRect, 0.0F, 180.0F)
        chamferPath.CloseFigure()
    End Sub

    Private Sub CreateCircularRackPaths(ByVal pixelRectangle As Rectangle, ByRef rackPath As Drawing2D.GraphicsPath, ByRef chamferPath As Drawing2D.GraphicsPath)
        'creates the two paths
        ' - rackPath 
        '       is the full rack path
        ' - chamferPath 
        '       is the path of inner border line of the rack
        If myRackType = RackType.CircularReagentStation Then
            Call CreateCircularReagentStationRackPaths(pixelRectangle, rackPath, chamferPath)
        Else
            Call CreateCircularSampleRackPaths(pixelRectangle, rackPath, chamferPath)
        End If
    End Sub

#End Region '" Helper methods for the drawing methods "

#Region " Drawing methods "
    ''' <summary>
    ''' The order matters: background, then the clip (circular only), graphics under the vials,
    ''' vials, labels, graphics on top. The clip is then reset, so the border lines paint over
    ''' the clipped content.
    ''' </summary>
    Friend Sub Draw(ByVal scale As Scale, ByVal drawLabels As Boolean)
        'draws all subobjects of the rack: vials first, then racklabels (enabled if the drawLabels is true)
        'rack itself will be drawn last (the rack borders)
        Dim rackPathPixel As Drawing2D.GraphicsPath = Nothing
        Dim chamferPlasticPathPixel As Drawing2D.GraphicsPath = Nothing
        Dim rackVirtualSizeScale As Scale = Nothing
        Dim rectanglePixel As Rectangle
        Dim rectangleCentiMillimeter As Rectangle = myCentiMillimeterRectangle
        Dim vial As Vial
        Dim graphic As GraphicBase
        Dim pen As Pen
        Dim brush As Brush = Nothing

        Try

            rectanglePixel = scale.CentiMillimeter2Pixels(rectangleCentiMillimeter)

            'draw rack gray background
            brush = New SolidBrush(myColor)
            If myCircularRack Then
                'circular rack
                Call CreateCircularRackPaths(rectanglePixel, rackPathPixel, chamferPlasticPathPixel)
                'fill the rack border lines
                scale.g.FillPath(brush, rackPathPixel) 'draw gray border
                scale.g.DrawPath(Pens.Black, rackPathPixel) 'outer black line
                ' Everything drawn after this, up to ResetClip, cannot spill past the inner
                ' border of a circular rack.
                scale.g.SetClip(chamferPlasticPathPixel)
            Else
                scale.g.FillRectangle(brush, rectanglePixel)
                ControlPaint.DrawBorder3D(scale.g, rectanglePixel, Border3DStyle.Raised)
            End If

            If myGraphicsArray.Count > 0 Then
                ' Graphics get a copy of the scale whose origin is the rack origo, so their
                ' coordinates are relative to XOrigo/YOrigo. This scale exists only when there
                ' are graphics; the later loop over the same list never runs without it.
                rackVirtualSizeScale = scale.Clone
                rackVirtualSizeScale.SetRelativeOrigo(XOrigo, YOrigo)

                'draw any rack graphics (only those not on top of vials, like circulargraphiclines)
                For Each graphic In myGraphicsArray
                    If graphic.DrawOnTopOfVials = False Then
                        graphic.Draw(rackVirtualSizeScale)
                    End If
                Next
            End If

            'draw vials
            For Each vial In myVialArray
                vial.Draw(scale, DrawVialFlags.Normal)
            Next

            'draw rack labels (location labels)
            If drawLabels Then
                Dim rackLabel As RackLabel
                For Each rackLabel In myRackLabelsArray
                    rackLabel.Draw(scale)
                Next
            End If

            'draw graphics on top of vials
            For Each graphic In myGraphicsArray

                If graphic.DrawOnTopOfVials Then
                    graphic.Draw(rackVirtualSizeScale)
                End If
            Next

            If myCircularRack Then
                'draw outer white border lines
                scale.g.ResetClip()
                ' The width is 100 layout units converted to pixels, so it follows the zoom.
                pen = New Pen(AdjustColorBrightness(myColor, 0.25F), CSng(scale.CentiMillimeter2Pixels(100)))

                Try
                    'draw white borderline
                    scale.g.DrawPath(pen, chamferPlasticPathPixel)

                    ' Pens.Black is a shared system pen and is not disposed; only the pen
                    ' created above is.
                    scale.g.DrawPath(Pens.Black, rackPathPixel)
                Finally
                    pen.Dispose()
                End Try
            End If

        Finally
            If Not chamferPlasticPathPixel Is Nothing Then chamferPlasticPathPixel.Dispose()
            If Not rackPathPixel Is Nothing Then rackPathPixel.Dispose()
            If Not brush Is Nothing Then brush.Dispose()

        End Try
    End Sub

#End Region ' "Drawing methods "

    Friend Sub RedrawRequestFromVial(ByVal vial As Vial, ByVal redrawSelectionArea As Boolean)
        'note: redrawSelectionArea=true to redraw the current selection area of the rack tray 
        'redraw request by one of our vials
        RaiseEvent RedrawVial(vial, redrawSelectionArea)
    End Sub

    Friend Function IsPointInRack(ByVal scale As Scale, ByVal pixelPoint As Point) As Boolean
        'return value: true if the pixelPoint is on top of the rack
        'pixelPoint: point in the screen/printer device context relative to the RackTraySite 
        'scale: scale used to convert between pixel and centimillimeter coordinates

        Dim rectanglePixel As Rectangle = scale.CentiMillimeter2Pixels(myCentiMillimeterRectangle)

        If myCircularRack Then
            Dim rackPathPixel As Drawing2D.GraphicsPath = Nothing
            Dim chamferPlasticPathPixel As Drawing2D.GraphicsPath = Nothing

            Try
                Call CreateCircularRackPaths(rectanglePixel, rackPathPixel, chamferPlasticPathPixel)
                ' The hit test uses the full outline, not the chamfer. The paths are disposed
                ' in Finally even though Return leaves the Try.
                Return rackPathPixel.IsVisible(pixelPoint)
            Finally
                'cleanup
                If rackPathPixel Is Nothing = False Then rackPathPixel.Dispose()
                If chamferPlasticPathPixel Is Nothing = False Then chamferPlasticPathPixel.Dispose()
            End Try
        Else
            Return rectanglePixel.Contains(pixelPoint)
        End If
    End Function

    Friend Sub GetRackTraySite(ByRef originalLocation As Point, ByRef layoutRectangle As Rectangle, ByRef origoOffset As Point)
        'to be called by a RackTray instance
        originalLocation = myCentiMillimeterOriginalLocation
        layoutRectangle = myCentiMillimeterRectangle
        origoOffset = myCentiMillimeterOrigoOffset
    End Sub

    ''' <summary>
    ''' Offsets are from the original location, not added up: original (2000, 0) with Move(500,
    ''' 100) gives (2500, 100) however often it is called.
    ''' </summary>
    Friend Sub Move(ByVal x As Integer, ByVal y As Integer)
        'to be called by a RackTray instance
        myCentiMillimeterRectangle.X = myCentiMillimeterOriginalLocation.X + x
        myCentiMillimeterRectangle.Y = myCentiMillimeterOriginalLocation.Y + y
    End Sub

    Friend Sub SetRackTraySite(ByVal originalLocation As Point, ByVal layoutRectangle As Rectangle, ByVal origoOffset As Point)
        'to be called by a RackTray instance
        myCentiMillimeterOriginalLocation = originalLocation
        myCentiMillimeterRectangle = layoutRectangle
        myCentiMillimeterOrigoOffset = origoOffset
    End Sub

    Friend Sub SetRackSize(ByVal size As Size)
        'will change the size of 'myCentiMillimeterRectangle.Size' 
        'to be called by a RackTray instance
        myCentiMillimeterRectangle.Size = size
    End Sub

    Friend Sub SetRackOrigoOffset(ByVal x As Integer, ByVal y As Integer)
        'will modify 'myCentiMillimeterOrigoOffset'
        'to be called by a RackTray instance
        myCentiMillimeterOrigoOffset.X = x
        myCentiMillimeterOrigoOffset.Y = y
    End Sub

    Friend Function IsEmptyPlaceholder() As Boolean
        Return myEmptyPlaceholder
    End Function

    Protected Sub FireRedrawRack(ByVal contentChanged As Boolean)
        RaiseEvent RedrawRack(Me, contentChanged)
    End Sub

    Private Sub LoadRackFile(ByVal rackFileName As String, ByVal strictSyntaxChecking As Boolean)
        'load a rack file
        Dim line As String

        'open rack file for reading
        Dim rackFileStream As StreamReader 'rack file stream

        Dim vialDisplayNameMapper As VialDisplayNameMapper = Nothing
        Dim rack As Rack = Nothing
        ' When this rack is held by a RackTray, the file is first read into a separate rack.
        ' This rack is cleared and filled only after that load succeeds, so a failing file
        ' leaves it unchanged. Clear keeps the layout fields while in a tray, and
        ' CopyContentTo does not copy them, so the tray site survives the reload.
        If Me.RackTray Is Nothing Then
            ' Outside a tray, Clear runs before the file is opened. A path that cannot be
            ' opened leaves the rack already cleared, and since OpenText is outside the Try,
            ' that error reaches the caller unwrapped.
            Clear()
            rackFileStream = File.OpenText(rackFileName)
        Else
            'if used by a RackTray we have to make sure we set the rack settings after completely reading the 
            'rack file (each rack file section are optional)
            'we mimic clone
            If (IsAvailable() = False) Then
                Throw New RackTrayException(RackTrayExceptionType.RackIsNotAvailableAndCannotBeChanged)
            End If
            rack = New Rack
            rack.LoadRackFile(rackFileName, strictSyntaxChecking)
            If myRackType <> RackType.Unknown And myRackType <> rack.myRackType Then
                Throw New RackTrayException(RackTrayExceptionType.RackTypeMismatch)
            End If
            Clear()
            rack.CopyContentTo(Me)
            Return
        End If

        Try
            'several sections
            ' - rack section -                  RackType, Name, Wellname, Radius etc
            ' - pos section -                   Used for positions
            ' - mix section (optional)
            ' - vialDisplayNames section (optional)
            ' - wells section -                 VialTypes
            ' - graphics section (optional)

            'first we find the [RACK] section (we do this first because we need the rack type 
            'to be known when the POS section is read)
            line = rackFileStream.ReadLine
            ' The first pass reads only [RACK], so the rack type, circular flag and radii are
            ' known before POS and GRAPHICS build their anchors, whatever order the sections
            ' are in. Without a [RACK] section this loop reads to the end of the file, and the
            ' rack stays non-circular with an empty position id.
            Do While Not (line Is Nothing)
                line = line.Trim
                If (line.Length = 0) Or (line.StartsWith(";")) Then
                    'comment or empty line, skip it
                    line = rackFileStream.ReadLine
                ElseIf String.Compare(line, "[RACK]", True) = 0 Then
                    Call LoadRackSection(rackFileStream, strictSyntaxChecking, line)
                    Exit Do
                Else
                    'skipping line
                    line = rackFileStream.ReadLine
                End If
            Loop

            ' StreamReader reads ahead into its own buffer. That buffer must be thrown away
            ' when the base stream is moved back to the start. Otherwise the second pass would
            ' carry on from text already buffered by the first pass.
            rackFileStream.DiscardBufferedData()
            rackFileStream.BaseStream.Seek(0, SeekOrigin.Begin)
            line = rackFileStream.ReadLine
            ' Each section reader returns with `line` holding the next section header, or
            ' Nothing at end of file. So this loop must not read another line after calling
            ' one; that header is handled on the next pass of the loop.
            Do While Not (line Is Nothing)
                line = line.Trim
                If (line.Length = 0) Or (line.StartsWith(";")) Then
                    'comment or empty line, skip it
                    line = rackFileStream.ReadLine
                ElseIf line.StartsWith("[") Then
                    'section header
                    If String.Compare(line, "[POS]", True) = 0 Then
                        Call LoadPosSection(rackFileStream, strictSyntaxChecking, line)
                    ElseIf String.Compare(line, "[RACK]", True) = 0 Then
                        ' [RACK] was already read by the first pass, so here it is only
                        ' stepped over.
                        Call SkipUnknownSection(rackFileStream, line)
                    ElseIf String.Compare(line, "[WELLS]", True) = 0 Then
                        Call LoadWellsSection(rackFileStream, strictSyntaxChecking, line)
                    ElseIf String.Compare(line, "[GRAPHICS]", True) = 0 Then
                        Call LoadGraphicsSection(rackFileStream, strictSyntaxChecking, line)
                    ElseIf String.Compare(line, "[MIX]", True) = 0 Then
                        'the MIX section may be present in the file, so we just ignore it
                        mySupportsMixVials = True
                        Call SkipUnknownSection(rackFileStream, line)
                    ElseIf String.Compare(line, "[VIALDISPLAYNAMES]", True) = 0 Then
                        vialDisplayNameMapper = New VialDisplayNameMapper(rackFileStream, strictSyntaxChecking, line)
                    Else
                        ' Unknown sections are errors only in strict mode; otherwise the whole
                        ' section is stepped over.
                        If strictSyntaxChecking Then
                            Throw New RackTrayException(RackTrayExceptionType.UnknownSectionInRackFile, line)
                        Else
                            Call SkipUnknownSection(rackFileStream, line)
                        End If
                    End If
                Else
                    'something we don't understand
                    If strictSyntaxChecking Then
                        Throw New RackTrayException(RackTrayExceptionType.GarbageInRackFile) 'don't know about this line
                    End If
                    line = rackFileStream.ReadLine
                End If
            Loop

            'clear row and column of all vials if any vials are assymetric
            If mySymmetricSettings Is Nothing = False Then
                If mySymmetricSettings.Enable = False Then
                    Dim vial As Vial
                    For Each vial In myVialArray
                        vial.ClearRowAndColumn()
                    Next
                End If
            End If

            'set the display name overrides
            If vialDisplayNameMapper IsNot Nothing Then

                myIsVialDisplayNamesDefined = vialDisplayNameMapper.IsDisplayNamesDefined

                Dim vial As Vial
                For Each vial In myVialArray
                    vial.DisplayNameWithoutRackId = vialDisplayNameMapper.GetVialDisplayName(vial.Name)
                Next
                myIncludeRackIdInVialDisplayNames = vialDisplayNameMapper.IncludeRackId
            End If

            'validate VialTypes
            Dim de As IDictionaryEnumerator
            Dim vialType As VialType
            de = myVialTypeHashtable.GetEnumerator()
            While de.MoveNext
                vialType = CType(de.Entry.Value, VialType)
                If vialType.IsValid = False Then
                    Throw New RackTrayException(RackTrayExceptionType.MissingOrIncompleteVialTypeDefinition, vialType.VialIdString)
                End If
            End While

            ' The file name is stored only after all sections parsed and all vial types passed
            ' validation.
            myFileName = rackFileName
            FireRedrawRack(True)

        Catch excp As Exception
            ' Every failure inside the Try, including the RackTrayExceptions raised by the
            ' section readers, reaches the caller as ReadRackFileFailure, with the original as
            ' the inner exception.
            Throw New RackTrayException(RackTrayExceptionType.ReadRackFileFailure, excp)
        Finally
            rackFileStream.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Parses "from to startDeltaX startDeltaY fifth deltaX deltaY vialType", which must be
    ''' exactly eight values. From and to are each a letter with a number ("A1"), a letter alone
    ''' ("A") or a number alone ("6"), and both ends must be the same kind. When addVials is
    ''' False the line is still fully parsed and its vial type registered, but no vial is added.
    ''' Any failure is rethrown as VialRangeParseFailureInRackFile.
    ''' </summary>
    Private Sub AddVialRange(ByVal rangeDescriptor As String, ByVal addVials As Boolean)
        'pos="A1 B4 0 0 19.5 19.5 15.6 water"
        'pos="A1 D1 0 0 8 8 5.6 water"
        Try
            Dim parameters As String()
            parameters = SplitArguments(rangeDescriptor)
            ' An upper bound of 7 means exactly eight values.
            If parameters.GetUpperBound(0) <> 7 Then
                Throw New RackTrayException(RackTrayExceptionType.InvalidNoParametersInRackFileVialRange, rangeDescriptor)
            End If

            Dim fromText, toText, fromLetter, toLetter, numberText, vialIdString As String
            Dim fromNumber As Integer = -1
            Dim toNumber As Integer = -1
            Dim startDeltaX, startDeltaY, fifthParameter, deltaX, deltaY As Integer

            fromText = parameters(0)
            toText = parameters(1)

            'setup the from position
            fromLetter = fromText.Substring(0, 1).ToUpper()
            If fromLetter >= "A" And fromLetter <= "Z" Then
                'is letter
                If fromText.Length > 1 Then
                    numberText = fromText.Substring(1)
                    fromNumber = CInt(numberText)
                End If
            Else
                fromNumber = CInt(fromText)
                fromLetter = " "
            End If

            'setup the to position
            toLetter = toText.Substring(0, 1).ToUpper()
            If toLetter >= "A" And toLetter <= "Z" Then
                'is letter
                If fromLetter = " " Then
                    Throw New RackTrayException(RackTrayExceptionType.MismatchBetweenFromAndToPositionInRackFileVialRange, rangeDescriptor)
                End If
                If toText.Length > 1 Then
                    numberText = toText.Substring(1)
                    toNumber = CInt(numberText)
                    If fromNumber = -1 Then
                        'Example: C A1
                        Throw New RackTrayException(RackTrayExceptionType.MismatchBetweenFromAndToPositionInRackFileVialRange, rangeDescriptor)
                    End If
                End If
            Else
                If fromLetter <> " " Then
                    'from is a letter and to is a number 
                    Throw New RackTrayException(RackTrayExceptionType.MismatchBetweenFromAndToPositionInRackFileVialRange, rangeDescriptor)
                End If
                toNumber = CInt(toText)
                toLetter = " "
            End If

            ' Letters and numbers are compared separately, so "B2 A3" and "A3 A2" are both
            ' rejected. "A1 C" also fails here: fromNumber is 1 while toNumber stays -1.
            If (fromLetter > toLetter) Or (fromNumber > toNumber) Then
                'example: B2 A3 or A3 A2
                Throw New RackTrayException(RackTrayExceptionType.FromIsGreaterThanToInRackFileVialRange, rangeDescriptor)
            End If

            'deltas and vialtype
            startDeltaX = CInt(parameters(2))
            startDeltaY = CInt(parameters(3))
            fifthParameter = CInt(parameters(4))
            deltaX = CInt(parameters(5))
            deltaY = CInt(parameters(6))
            vialIdString = parameters(7)
            Dim vialType As VialType
            vialType = GetVialType(vialIdString)

            'setup location
            Dim upperLeftLocation As Point
            Dim anchorX, anchorY As Integer

            'the location
            anchorX = ((Asc(toLetter) - Asc(fromLetter)) \ 2) * deltaX + startDeltaX
            anchorY = ((toNumber - fromNumber) \ 2) * deltaY + startDeltaY

            'vialPositionAnchor
            Dim vialPositionAnchor As PositionAnchor
            'create new uninitalized positionAnchor objects
            If myCircularRack Then
                ' For circular racks the X values are turned into angles by ANGLE_FACTOR and
                ' the Y values are radial. The offsets then count up from 0 at the first vial
                ' instead of being centered.
                vialPositionAnchor = New CircularPositionAnchor(startDeltaX / ANGLE_FACTOR, deltaX / ANGLE_FACTOR, startDeltaY, deltaY, Me)
            Else
                vialPositionAnchor = New PositionAnchor(anchorX, anchorY, deltaX, deltaY, Me)
            End If

            'multiple vials
            'determine how we setup row and column for the vial
            If fromLetter = " " Then
                '6-14 8 (P240)
                'Only one row
                'setup location
                If myCircularRack Then
                    upperLeftLocation.X = 0
                    upperLeftLocation.Y = 0
                ElseIf deltaX = 0 Then
                    'row oriented
                    upperLeftLocation.X = 0
                    upperLeftLocation.Y = -(toNumber - fromNumber) \ 2
                Else
                    'column oriented
                    upperLeftLocation.X = -(toNumber - fromNumber) \ 2
                    upperLeftLocation.Y = 0
                End If

                'setup symmetric settings if not present
                If addVials Then
                    If mySymmetricSettings Is Nothing Then
                        ' Only the first range or P line of the file creates the settings; any
                        ' later one switches symmetry off.
                        mySymmetricSettings = New SymmetricSettings(deltaX, deltaY, 0, toNumber - fromNumber)
                    Else
                        mySymmetricSettings.Enable = False
                    End If
                End If

                Dim vial As Vial
                Dim vialName As String
                For i As Integer = fromNumber To toNumber
                    'setup vialname
                    vialName = i.ToString()

                    'create new vial
                    vial = New Vial(vialName, upperLeftLocation, vialPositionAnchor, vialType, Me, myVialArray.Count, mySymmetricSettings.Row, mySymmetricSettings.Column)
                    If addVials Then
                        myVialArray.Add(vial) 'add vial to list
                        mySymmetricSettings.IncrementRowOrColumn()
                    End If

                    'goto next location
                    If deltaX = 0 Then
                        'row oriented
                        upperLeftLocation.Y += 1
                    Else
                        'column oriented
                        upperLeftLocation.X += 1
                    End If
                Next i
            ElseIf fromNumber = -1 Then
                'A-U 1 (P1600)
                'Only one column
                'setup location
                If myCircularRack Then
                    upperLeftLocation.X = 0
                    upperLeftLocation.Y = 0
                ElseIf deltaX = 0 Then
                    'row oriented
                    upperLeftLocation.X = 0
                    upperLeftLocation.Y = -(Asc(toLetter) - Asc(fromLetter)) \ 2
                Else
                    'column oriented
                    upperLeftLocation.X = -(Asc(toLetter) - Asc(fromLetter)) \ 2
                    upperLeftLocation.Y = 0
                End If

                'setup symmetric settings if not present
                If addVials Then
                    If mySymmetricSettings Is Nothing Then
                        mySymmetricSettings = New SymmetricSettings(deltaX, deltaY, Asc(toLetter) - Asc(fromLetter), 0)
                    Else
                        mySymmetricSettings.Enable = False
                    End If
                End If

                Dim vial As Vial
                Dim vialName As String
                For c As Integer = Asc(fromLetter) To Asc(toLetter)
                    'setup vialname
                    vialName = CStr(Char.ToUpper(Chr(c)))

                    'create new vial
                    vial = New Vial(vialName, upperLeftLocation, vialPositionAnchor, vialType, Me, myVialArray.Count, mySymmetricSettings.Row, mySymmetricSettings.Column)
                    If addVials Then
                        myVialArray.Add(vial) 'add vial to list
                        mySymmetricSettings.IncrementRowOrColumn()
                    End If

                    'goto next location
                    If deltaX = 0 Then
                        'row oriented
                        upperLeftLocation.Y += 1
                    Else
                        'column oriented
                        upperLeftLocation.X += 1
                    End If
                Next c
            Else
                'A-U 1-24 (Rack)
                'setup symmetric settings if not present
                If addVials Then
                    If mySymmetricSettings Is Nothing Then
                        mySymmetricSettings = New SymmetricSettings(deltaX, deltaY, Asc(toLetter) - Asc(fromLetter), toNumber - fromNumber)
                    Else
                        mySymmetricSettings.Enable = False
                    End If
                End If

                'get the upperleft location
                If myCircularRack Then
                    upperLeftLocation.X = 0
                Else
                    upperLeftLocation.X = -(Asc(toLetter) - Asc(fromLetter)) \ 2
                End If

                Dim vial As Vial
                Dim vialName As String
                ' Letters form the outer loop and numbers the inner one, so vials are added
                ' letter by letter (A1..A24, then B1..). In symmetric terms a letter is a
                ' column and a number is a row, which matches SymmetricSettings putting
                ' numberMaxIndex into MaxRow.
                For c As Integer = Asc(fromLetter) To Asc(toLetter)
                    ' The row restarts for each letter. Once symmetry is off, ResetRow and the
                    ' increments do nothing and Row reads -1.
                    mySymmetricSettings.ResetRow()
                    'setup location
                    If myCircularRack Then
                        upperLeftLocation.Y = 0
                    Else
                        upperLeftLocation.Y = -(toNumber - fromNumber) \ 2
                    End If

                    For row As Integer = fromNumber To toNumber
                        'setup vialname
                        vialName = CStr(Char.ToUpper(Chr(c))) & row.ToString()
                        'create new vial
                        vial = New Vial(vialName, upperLeftLocation, vialPositionAnchor, vialType, Me, myVialArray.Count, mySymmetricSettings.Row, mySymmetricSettings.Column)
                        If addVials Then
                            myVialArray.Add(vial) 'add vial to list
                        End If

                        'goto next location
                        upperLeftLocation.Y += 1
                        mySymmetricSettings.IncrementRow()
                    Next
                    upperLeftLocation.X += 1
                    mySymmetricSettings.IncrementColumn()
                Next
            End If

            ' After any circular range symmetry is off, so GetSymmetricVialMatrix throws and
            ' LoadRackFile clears the vials' rows and columns.
            If addVials AndAlso myCircularRack Then
                'circular racks are not treated as symmetric racks
                mySymmetricSettings.Enable = False
            End If
        Catch excp As Exception
            Throw New RackTrayException(RackTrayExceptionType.VialRangeParseFailureInRackFile, excp)
        End Try
    End Sub

    ''' <summary>
    ''' Parses "from to startDeltaX startDeltaY deltaX deltaY", which must be exactly six
    ''' values. A label end is one letter or a number; "A1" is rejected, and both ends must be
    ''' the same kind. All labels of the range share one anchor, placed the same way as for a
    ''' vial range.
    ''' </summary>
    Private Sub AddLabelRange(ByVal rangeDescriptor As String)
        'lr="R1 C24 0 0 19.5 19.5"
        Try
            Dim parameters As String()
            parameters = SplitArguments(rangeDescriptor)

            If parameters.GetUpperBound(0) <> 5 Then
                Throw New RackTrayException(RackTrayExceptionType.InvalidNoParametersInRackFileLabelRange, rangeDescriptor)
            End If

            Dim fromText, toText, fromLetter, toLetter As String
            Dim fromNumber As Integer = -1
            Dim toNumber As Integer = -1
            Dim startDeltaX, startDeltaY, anchorX, anchorY, deltaX, deltaY As Integer

            fromText = parameters(0)
            toText = parameters(1)

            'setup the from label
            fromLetter = fromText.Substring(0, 1).ToUpper()
            If fromLetter >= "A" And fromLetter <= "Z" Then
                'is letter
                If fromText.Length > 1 Then
                    Throw New RackTrayException(RackTrayExceptionType.TooManyCharactersInLabelRangeLabel, rangeDescriptor)
                End If
            Else
                fromLetter = " "
                fromNumber = CInt(fromText)
            End If

            'setup the to label
            toLetter = toText.Substring(0, 1).ToUpper()
            If toLetter >= "A" And toLetter <= "Z" Then
                'is letter
                If fromLetter = " " Then
                    Throw New RackTrayException(RackTrayExceptionType.MismatchBetweenFromAndToLabelInRackFileLabelRange, rangeDescriptor)
                End If
                If toText.Length > 1 Then
                    Throw New RackTrayException(RackTrayExceptionType.TooManyCharactersInLabelRangeLabel, rangeDescriptor)
                End If
            Else
                toLetter = " "
                toNumber = CInt(toText)
                If fromNumber = -1 Then
                    Throw New RackTrayException(RackTrayExceptionType.MismatchBetweenFromAndToLabelInRackFileLabelRange, rangeDescriptor)
                End If
            End If

            If (fromLetter > toLetter) Or (fromNumber > toNumber) Then
                'example: B A or 3 2
                Throw New RackTrayException(RackTrayExceptionType.FromIsGreaterThanToInRackFileLabelRange, rangeDescriptor)
            End If

            'deltas
            startDeltaX = CInt(parameters(2))
            startDeltaY = CInt(parameters(3))
            deltaX = CInt(parameters(4))
            deltaY = CInt(parameters(5))

            'setup location
            Dim positionAnchor As PositionAnchor
            'create new uninitalized circular or rectangular positionAnchor object
            anchorX = ((Asc(toLetter) - Asc(fromLetter)) \ 2) * deltaX + startDeltaX
            anchorY = ((toNumber - fromNumber) \ 2) * deltaY + startDeltaY
            If myCircularRack Then
                positionAnchor = New CircularPositionAnchor(startDeltaX / ANGLE_FACTOR, deltaX / ANGLE_FACTOR, startDeltaY, deltaY, Me)
            Else
                positionAnchor = New PositionAnchor(anchorX, anchorY, deltaX, deltaY, Me)
            End If

            'setup locations
            Dim labelLocation As Point
            ' fromNumber stays -1 for letter labels, so this branch holds only number labels.
            If fromNumber >= 0 Then
                'number labels
                If deltaX = 0 Then
                    'row oriented
                    labelLocation.X = 0
                    labelLocation.Y = -(toNumber - fromNumber) \ 2
                Else
                    'column oriented
                    labelLocation.X = -(toNumber - fromNumber) \ 2
                    labelLocation.Y = 0
                End If
                ' Circular labels count up from 0 instead of being centered.
                If myCircularRack Then
                    labelLocation.X = 0
                    labelLocation.Y = 0
                End If

                Dim rackLabel As RackLabel
                For i As Integer = fromNumber To toNumber
                    'create new racklabel
                    rackLabel = New RackLabel(i.ToString(), labelLocation, positionAnchor)
                    myRackLabelsArray.Add(rackLabel) 'add label to list

                    If deltaX = 0 Then
                        'row oriented
                        labelLocation.Y += 1
                    Else
                        'column oriented
                        labelLocation.X += 1
                    End If
                Next
            Else
                'letter labels
                If deltaX = 0 Then
                    'row oriented
                    labelLocation.X = 0
                    labelLocation.Y = -(Asc(toLetter) - Asc(fromLetter)) \ 2
                Else
                    'column oriented
                    labelLocation.X = -(Asc(toLetter) - Asc(fromLetter)) \ 2
                    labelLocation.Y = 0
                End If
                If myCircularRack Then
                    labelLocation.X = 0
                    labelLocation.Y = 0
                End If
                Dim rackLabel As RackLabel
                For c As Integer = Asc(fromLetter) To Asc(toLetter)
                    'create new racklabel
                    rackLabel = New RackLabel(CStr(Chr(c)), labelLocation, positionAnchor)
                    myRackLabelsArray.Add(rackLabel) 'add label to list

                    If deltaX = 0 Then
                        'row oriented
                        labelLocation.Y += 1
                    Else
                        'column oriented
                        labelLocation.X += 1
                    End If
                Next c
            End If
        Catch excp As Exception
            'unable to parse
            Throw New RackTrayException(RackTrayExceptionType.LabelRangeParseFailureInRackFile, excp)
        End Try

    End Sub

    ''' <summary>
    ''' Reads P (single vial) and R (range) lines, stopping with the next header left in `line`.
    ''' Once GRAPHICS vials are in use, P and R lines here are still parsed and their vial types
    ''' registered, but they add nothing. So GRAPHICS vials replace POS vials whichever section
    ''' comes first.
    ''' </summary>
    Private Sub LoadPosSection(ByVal rackFileStream As StreamReader, ByVal strictSyntaxChecking As Boolean, ByRef line As String)
        Dim parameters() As String
        Dim positionAnchor As PositionAnchor
        Dim text As String
        Dim vialType As VialType
        Dim locationX, locationY As Integer
        Dim ch As Char


        'load the vial positions and vial ranges
        line = rackFileStream.ReadLine
        Do While Not (line Is Nothing)
            line = line.Trim
            If line.Length > 0 Then
                ch = Char.ToUpper(line.Chars(0))
                If ch = "["c Then
                    Exit Do
                End If
                If ch = ";"c Then
                    GoTo nextLine
                End If
                If ch = "P"c Then
                    'vial
                    line = line.Substring(1)
                    parameters = SplitArguments(line)
                    Try
                        'setup location
                        If mySymmetricSettings Is Nothing Then
                            mySymmetricSettings = New SymmetricSettings(0, 0, 0, 0)
                        Else
                            mySymmetricSettings.Enable = False
                        End If

                        ' A P line gives name, x, y, a fourth value and the vial type;
                        ' parameters(3) is not read.
                        text = parameters(0)
                        locationX = CInt(parameters(1))
                        locationY = CInt(parameters(2))
                        vialType = GetVialType(parameters(4))
                        If myUseGraphicsVials = False Then
                            'ALL vials are here according to P000 locations (supports mix positions outside the rack area)
                            'create new uninitalized positionAnchor object
                            If myCircularRack Then
                                positionAnchor = New CircularPositionAnchor(locationX / ANGLE_FACTOR, 0.0F, locationY, 0, Me)
                            Else
                                positionAnchor = New PositionAnchor(locationX, locationY, 0, 0, Me)
                            End If
                            ' The index is the running vial count, so indices follow file
                            ' order across P lines and ranges.
                            myVialArray.Add(New Vial(text, New Point(0, 0), positionAnchor, vialType, Me, myVialArray.Count, mySymmetricSettings.Row, mySymmetricSettings.Column))
                        End If
                    Catch excp As Exception
                        Throw New RackTrayException(RackTrayExceptionType.InvalidPositionSpecificationInRackFile, excp)
                    End Try
                ElseIf ch = "R"c Then
                    'vial range
                    AddVialRange(line.Substring(1), Not myUseGraphicsVials)
                Else
                    If strictSyntaxChecking Then
                        Throw New RackTrayException(RackTrayExceptionType.GarbageInRackFilePosSection, line)
                    End If
                End If
            End If
nextLine:
            line = rackFileStream.ReadLine
        Loop

    End Sub

    ''' <summary>
    ''' Reads key=value lines up to the next header. Keys are case-insensitive and values are
    ''' trimmed. TYPE also sets the rack position id, which SetupRackDefaultValues then leaves
    ''' alone.
    ''' </summary>
    Private Sub LoadRackSection(ByVal rackFileStream As StreamReader, ByVal strictSyntaxChecking As Boolean, ByRef line As String)
        Dim parameterName As String
        Dim parameterValue As String
        Dim p As Integer
        Dim parsedArcAngle As Double

        'load the rack parameters
        line = rackFileStream.ReadLine
        Do While Not (line Is Nothing)
            line = line.Trim
            If line.StartsWith("[") Then
                Exit Do
            End If
            ' Comment lines are not skipped before this point. A comment containing '=' yields
            ' a name starting with ';', which Case Else accepts.
            p = line.IndexOf("=")
            If p >= 0 Then
                parameterName = line.Substring(0, p)
                parameterValue = line.Substring(p + 1)
                parameterName = parameterName.Trim.ToUpper
                parameterValue = parameterValue.Trim
                Select Case parameterName
                    Case "NAME"
                        myName = parameterValue
                    Case "TYPE"
                        parameterValue = parameterValue.ToUpper
                        Select Case parameterValue
                            Case "REAGENT"
                                myRackType = RackType.Reagent
                                myRackPositionId = "R2"
                            Case "SAMPLE"
                                myRackType = RackType.Sample
                                myRackPositionId = "R1"
                            Case "SAMPLEANDREAGENT"
                                myRackType = RackType.SampleAndReagent
                                myRackPositionId = "R1"
                            Case "CIRCULARSAMPLE"
                                myRackType = RackType.CircularSampleRack
                                myRackPositionId = "R1"
                            Case "3DREAGENTSTATION", "S51REAGENTSTATION"
                                myRackType = RackType.S51ReagentStation
                                myRackPositionId = "S"
                            Case "A100REAGENTSTATION"
                                myRackType = RackType.A100ReagentStation
                                myRackPositionId = "S"
                            Case "CIRCULARREAGENTSTATION"
                                myRackType = RackType.CircularReagentStation
                                myRackPositionId = "S"
                            Case Else
                                Throw New RackTrayException(RackTrayExceptionType.InvalidRackTypeInRackFile, parameterValue)
                        End Select
                    Case "ID"
                        myIdNumber = CInt(parameterValue)
                    Case "WELLNAME"
                        myWellName = parameterValue
                    Case "COLOR"
                        myColor = GetColorValue(parameterValue)
                    Case "RADIUS"
                        myRadiusCentiMillimeter = CInt(parameterValue)
                    Case "CENTERRADIUS"
                        myCenterRadiusCentiMillimeter = CInt(parameterValue)
                    Case "ARCANGLE"
                        ' The invariant culture makes '.' the decimal separator on any
                        ' machine.
                        If Double.TryParse(parameterValue, Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, parsedArcAngle) Then
                            myArcAngle = CSng(parsedArcAngle)
                        Else
                            Throw New RackTrayException(RackTrayExceptionType.InvalidArcAngle, line)
                        End If
                    ' Unknown keys are ignored unless strict.
                    Case Else
                        If parameterName.StartsWith(";") Then
                            'comment - ignore
                        ElseIf strictSyntaxChecking Then
                            Throw New RackTrayException(RackTrayExceptionType.GarbageInRackFileRackSection, line)
                        End If
                End Select
            Else
                If strictSyntaxChecking Then
                    line = line.Replace(ControlChars.Tab, " "c).Trim
                    If (line.StartsWith(";") = False) And (line.Length > 0) Then
                        Throw New RackTrayException(RackTrayExceptionType.GarbageInRackFileRackSection, line)
                    End If
                End If
            End If
            line = rackFileStream.ReadLine
        Loop

        SetupRackDefaultValues()

        ' Defaults were just filled only for circular racks. So for a non-circular rack, any
        ' non-zero value here came from the file.
        If strictSyntaxChecking Then
            If myCircularRack = False Then
                If myRadiusCentiMillimeter <> 0 Then
                    Throw New RackTrayException(RackTrayExceptionType.RackRadiusSpecifiedForNonCircularRack)
                End If
                If myCenterRadiusCentiMillimeter <> 0 Then
                    Throw New RackTrayException(RackTrayExceptionType.CenterRadiusSpecifiedForNonCircularRack)
                End If
                If myArcAngle <> 0.0F Then
                    Throw New RackTrayException(RackTrayExceptionType.ArcAngleSpecifiedForNonCircularRack)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads up to the next header. HELP&lt;type&gt;=text and WELLNAME&lt;type&gt;=text set
    ''' text on the vial type named after the prefix. A key starting with C or R is itself a
    ''' vial type, with "min max" or "min,max" volumes. Other keys are ignored, even in strict
    ''' mode.
    ''' </summary>
    Private Sub LoadWellsSection(ByVal rackFileStream As StreamReader, ByVal strictSyntaxChecking As Boolean, ByRef line As String)
        'Load and parse the well section
        Dim parameterDescriptor As String
        Dim parameterName As String
        Dim parameterValue As String
        Dim vialIdString As String
        Dim p As Integer

        line = rackFileStream.ReadLine()
        Do While Not line Is Nothing
            line = line.Trim
            If line.StartsWith("[") Then
                Exit Do
            End If
            p = line.IndexOf("=")
            If p >= 0 Then
                'parameter
                parameterDescriptor = line.Substring(0, p)
                parameterValue = line.Substring(p + 1)
                parameterName = parameterDescriptor.Trim().ToUpper()
                parameterValue = parameterValue.Trim()
                Select Case True
                    Case parameterName.StartsWith("HELP")
                        'helpString, ex: "HELPC1 = This is a wash vial"
                        Dim vialType As VialType
                        ' Example: "HELPC1 = text" sets the help of type "C1".
                        vialIdString = parameterName.Substring(4)
                        vialType = GetVialType(vialIdString)
                        vialType.helpString = parameterValue
                    Case parameterName.StartsWith("WELLNAME")
                        'wellname, ex: "WELLNAMEwash = Wash Vial"
                        vialIdString = parameterName.Substring(8)
                        Dim vialType As VialType
                        vialType = GetVialType(vialIdString)
                        vialType.wellName = parameterValue
                    Case parameterName.StartsWith("C") Or parameterName.StartsWith("R")
                        'volumevalue, e.g. "C2=10 24"
                        Dim vialType As VialType
                        'min and max volume are separated by a space or a ','
                        vialType = GetVialType(parameterName)
                        ' The space is looked for first, so if both separators appear, the
                        ' split is at the space. A value with neither fails with
                        ' InvalidVolumeSpecificationInRackFile.
                        p = parameterValue.IndexOf(" "c)
                        If p = -1 Then
                            p = parameterValue.IndexOf(","c)
                            If p = -1 Then
                                Throw New RackTrayException(RackTrayExceptionType.InvalidVolumeSpecificationInRackFile)
                            End If
                        End If
                        vialType.minVolume = CInt(parameterValue.Substring(0, p))
                        vialType.maxVolume = CInt(parameterValue.Substring(p + 1))
                    ' In strict mode a ';' line containing '=' is rejected here, while a ';'
                    ' line without '=' is accepted below.
                    Case parameterName.StartsWith(";")
                        If strictSyntaxChecking Then
                            Throw New RackTrayException(RackTrayExceptionType.GarbageInRackFileWellsSection, line)
                        End If
                    Case Else
                        'do nothing
                End Select

            Else
                If strictSyntaxChecking Then
                    line = line.Replace(ControlChars.Tab, " "c).Trim
                    If (line.StartsWith(";") = False) And (line.Length > 0) Then
                        Throw New RackTrayException(RackTrayExceptionType.GarbageInRackFileWellsSection, line)
                    End If
                End If
            End If
            line = rackFileStream.ReadLine()
        Loop
    End Sub

    ''' <summary>
    ''' Line prefixes: P vial, R vial range, LR label range, B box, E ellipse, T text, CL
    ''' circular line, CT circular text. Other L and C forms are ignored even in strict mode. A
    ''' line that is only "L" or "C" fails on Chars(1), which LoadRackFile reports as
    ''' ReadRackFileFailure.
    ''' </summary>
    Private Sub LoadGraphicsSection(ByVal rackFileStream As StreamReader, ByVal strictSyntaxChecking As Boolean, ByRef line As String)
        Dim parameters() As String
        Dim positionAnchor As PositionAnchor
        Dim text As String
        Dim vialType As VialType
        Dim locationX, locationY As Integer
        Dim graphic As GraphicBase

        'load the graphics, the graphics vials and the rack labels
        line = rackFileStream.ReadLine
        Do While Not (line Is Nothing)
            line = line.Trim
            If line.Length > 0 Then
                Select Case Char.ToUpper(line.Chars(0))
                    Case "["c
                        Exit Do
                    Case ";"c
                        GoTo nextLine
                    Case "P"c
                        'vial
                        line = line.Substring(1)
                        ' Tabs are replaced only for P lines in this section.
                        line = line.Replace(ControlChars.Tab, " "c)
                        parameters = SplitArguments(line)
                        ' The first P or R line here discards the vials and symmetric settings
                        ' built from POS, once. Vial types registered by POS stay.
                        If myUseGraphicsVials = False Then
                            myVialArray.Clear()
                            mySymmetricSettings = Nothing
                            myUseGraphicsVials = True 'only created if there are no other positioned vials
                        End If
                        Try
                            'setup location
                            If mySymmetricSettings Is Nothing Then
                                mySymmetricSettings = New SymmetricSettings(0, 0, 0, 0)
                            Else
                                mySymmetricSettings.Enable = False
                            End If

                            text = parameters(0)
                            locationX = CInt(parameters(1))
                            locationY = CInt(parameters(2))
                            vialType = GetVialType(parameters(4))

                            'create new uninitalized Circular or Rectangular positionAnchor object
                            If myCircularRack Then
                                positionAnchor = New CircularPositionAnchor(locationX / ANGLE_FACTOR, 0.0F, locationY, 0, Me)
                            Else
                                positionAnchor = New PositionAnchor(locationX, locationY, 0, 0, Me)
                            End If
                            myVialArray.Add(New Vial(text, New Point(0, 0), positionAnchor, vialType, Me, myVialArray.Count, mySymmetricSettings.Row, mySymmetricSettings.Column))
                        Catch excp As Exception
                            Throw New RackTrayException(RackTrayExceptionType.InvalidPositionSpecificationInRackFileGraphicsSection, excp)
                        End Try

                    Case "R"c
                        'vial range
                        If myUseGraphicsVials = False Then
                            myVialArray.Clear()
                            mySymmetricSettings = Nothing
                            myUseGraphicsVials = True 'only created if there are no other positioned vials
                        End If
                        AddVialRange(line.Substring(1), True)
                    Case "L"c
                        'rack label
                        If Char.ToUpper(line.Chars(1)) = "R"c Then
                            AddLabelRange(line.Substring(2))
                        End If
                    Case "B"c
                        'box
                        graphic = New GraphicRectangle(line.Substring(1).Trim)
                        myGraphicsArray.Add(graphic)
                    Case "E"c
                        'ellipse
                        graphic = New GraphicEllipse(line.Substring(1).Trim)
                        myGraphicsArray.Add(graphic)
                    Case "T"c
                        'text
                        graphic = New GraphicText(line.Substring(1).Trim)
                        myGraphicsArray.Add(graphic)
                    Case "C"c
                        'circular graphics
                        Select Case Char.ToUpper(line.Chars(1))
                            Case "L"c
                                'circularline
                                graphic = New CircularGraphicLine(line.Substring(2).Trim)
                                myGraphicsArray.Add(graphic)
                            Case "T"c
                                'circular text
                                graphic = New CircularGraphicText(line.Substring(2).Trim)
                                myGraphicsArray.Add(graphic)
                        End Select
                    Case Else
                        If strictSyntaxChecking Then
                            Throw New RackTrayException(RackTrayExceptionType.GarbageInRackFileGraphicsSection, line)
                        End If
                End Select
            End If
nextLine:
            line = rackFileStream.ReadLine
        Loop
    End Sub

    ''' <summary>
    ''' Like the section readers, this leaves the next header, or Nothing, in `line`.
    ''' </summary>
    Private Shared Sub SkipUnknownSection(ByVal rackFileStream As StreamReader, ByRef line As String)
        'skip this section
        line = rackFileStream.ReadLine
        Do While Not (line Is Nothing)
            line = line.Trim
            If line.StartsWith("[") Then
                'new section
                Exit Do
            End If
            'skip line
            line = rackFileStream.ReadLine
        Loop
    End Sub

    ''' <summary>
    ''' Only fills values that are still empty or zero, so values read from [RACK] win. Called
    ''' after [RACK] is read and by New(rackType).
    ''' </summary>
    Private Sub SetupRackDefaultValues()
        'setup default values based on myRackPositionId and myRackType (circular rack etc)

        'set default values to fields
        If (myRackPositionId Is Nothing) OrElse (myRackPositionId = "") Then
            Select Case RackType
                Case RackType.Reagent : myRackPositionId = "R2"
                Case RackType.S51ReagentStation, RackType.A100ReagentStation, RackType.CircularReagentStation : myRackPositionId = "S"
                Case RackType.Sample, RackType.SampleAndReagent, RackType.CircularSampleRack : myRackPositionId = "R1"
                Case RackType.Unknown
                    myRackPositionId = ""
            End Select
        End If

        'setup default values based on myRackType
        myCircularRack = False
        ' The circular flag is recomputed from the rack type on every call.
        Select Case myRackType
            Case RackType.CircularReagentStation
                myCircularRack = True
                If myArcAngle = 0.0F Then myArcAngle = DEFAULT_REAGENTSTATION_ARCANGLE
            Case RackType.CircularSampleRack
                myCircularRack = True
                If myArcAngle = 0.0F Then myArcAngle = DEFAULT_SAMPLERACK_ARCANGLE
        End Select

        'setup default radius and centerRadius values
        If myCircularRack Then
            If myRadiusCentiMillimeter = 0 Then
                myRadiusCentiMillimeter = DEFAULT_RADIUS
            End If
            If myCenterRadiusCentiMillimeter = 0 Then
                myCenterRadiusCentiMillimeter = DEFAULT_CENTERRADIUS
            End If
        End If

    End Sub


    Public Function CloneObject() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

#End Region

#Region " Internal types "

    ''' <summary>
    ''' Tracks the row and column of the next vial of the one range that created it. Once
    ''' disabled, Row, Column, MaxRow and MaxColumn all return -1, and the increments and
    ''' ResetRow do nothing.
    ''' </summary>
    Protected Class SymmetricSettings
        Private _maxRow As Integer = 0
        Private _maxColumn As Integer = 0
        Private _column As Integer = 0
        Private _row As Integer = 0
        Private _incrementRow As Boolean = False
        Private _incrementColumn As Boolean = False
        Private _enable As Boolean = True
        ''' <summary>
        ''' deltaX = 0 counts rows only and deltaY = 0 counts columns only; both zero, as for P
        ''' lines, counts rows. Otherwise numbers give rows and letters give columns. Example:
        ''' "A1 C5" with both deltas set gives MaxRow 4 and MaxColumn 2.
        ''' </summary>
        Friend Sub New(ByVal deltaX As Integer, ByVal deltaY As Integer, ByVal characterMaxIndex As Integer, ByVal numberMaxIndex As Integer)
            'deltaX, deltaY: determines the orientation of the vials
            'characterMaxIndex: maximum index of the letter coordinate (or zero if not existing)
            'numberMaxIndex: maximum index of the number coordinate  (or zero if not existing)
            If deltaX = 0 Then
                'row oriented
                If characterMaxIndex > 0 Then
                    'characterMaxIndex initialized
                    _maxRow = characterMaxIndex
                Else
                    _maxRow = numberMaxIndex
                End If
                _incrementRow = True
            ElseIf deltaY = 0 Then
                'column oriented
                If characterMaxIndex > 0 Then
                    'characterMaxIndex initialized
                    _maxColumn = characterMaxIndex
                Else
                    _maxColumn = numberMaxIndex
                End If
                _incrementColumn = True
            Else
                'Both row and column is initialized
                _maxRow = numberMaxIndex
                _maxColumn = characterMaxIndex
                _incrementRow = True
                _incrementColumn = True
            End If
        End Sub

        Public Sub IncrementRow()
            If _incrementRow And _enable Then _row += 1
        End Sub

        Public Sub IncrementColumn()
            If _incrementColumn And _enable Then _column += 1
        End Sub

        Public Sub IncrementRowOrColumn()
            IncrementRow()
            IncrementColumn()
        End Sub

        Public ReadOnly Property Row() As Integer
            Get
                If _enable Then
                    Return _row
                Else
                    Return -1
                End If
            End Get
        End Property

        Public ReadOnly Property Column() As Integer
            Get
                If _enable Then
                    Return _column
                Else
                    Return -1
                End If
            End Get
        End Property

        Public ReadOnly Property MaxRow() As Integer
            Get
                If _enable Then
                    Return _maxRow
                Else
                    Return -1
                End If
            End Get
        End Property

        Public ReadOnly Property MaxColumn() As Integer
            Get
                If _enable Then
                    Return _maxColumn
                Else
                    Return -1
                End If
            End Get
        End Property

        Public Property Enable() As Boolean
            Get
                Return _enable
            End Get
            Set(ByVal Value As Boolean)
                _enable = Value
            End Set
        End Property

        Public Sub ResetRow()
            If _enable Then _row = 0
        End Sub
    End Class
#End Region

    Public Class RackSorter
        Implements IComparer
        Private _sortBy As RackSortByOptions
        Private _sortOrder As SortOrder

        Public Sub New(ByVal sortBy As RackSortByOptions, ByVal sortOrder As SortOrder)
            _sortBy = sortBy
            _sortOrder = sortOrder
        End Sub

        ''' <summary>
        ''' Reagent stations come first, then reagent, sample-and-reagent and sample racks.
        ''' Circular and Unknown types come last with 100.
        ''' </summary>
        Private Shared Function TypeOrder(ByVal type As RackType) As Integer
            'sort order used when sorting by type and then by name
            Select Case type
                Case RackType.Sample : Return 3
                Case RackType.SampleAndReagent : Return 2
                Case RackType.Reagent : Return 1
                Case RackType.S51ReagentStation : Return 0
                Case RackType.A100ReagentStation : Return 0
                Case Else : Return 100
            End Select
        End Function

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim firstRack As Rack = CType(x, Rack)
            Dim secondRack As Rack = CType(y, Rack)
            Dim value As Integer

            Select Case _sortBy
                Case RackSortByOptions.ByName
                    value = String.Compare(firstRack.Name, secondRack.Name, True)
                Case RackSortByOptions.ByTypeAndName
                    value = TypeOrder(firstRack.RackType) - TypeOrder(secondRack.RackType)
                    If value = 0 Then
                        value = String.Compare(firstRack.Name, secondRack.Name, True)
                    End If
                Case RackSortByOptions.ByTypeAndToStringValue
                    value = TypeOrder(firstRack.RackType) - TypeOrder(secondRack.RackType)
                    If value = 0 Then
                        value = String.Compare(firstRack.ToString, secondRack.ToString, True)
                    End If
            End Select

            ' Descending negates the whole result, including the name comparison.
            If _sortOrder = SortOrder.Descending Then
                value = -value
            End If

            Return value
        End Function
    End Class

End Class
