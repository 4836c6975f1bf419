' Holds a named region of sample positions together with its placement settings (rack, fill order,
' anchor, vial size, pooling, color), two sort keys and a list of position variables. Settings can
' be copied between regions, compared, cloned, read from or written to an XML bag keyed by
' "_Region:" plus the name, and printed as an HTML table. GetSortedPositionArray first primes
' every variable through PrepareForSort with its enumeration index and both sort property names,
' then sorts with a comparer built from both sort orders. The sort key array always has two slots;
' the public constructors fill both, and Clone fills them through CopySettingsFrom.
Option Explicit On 
Option Strict On


Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports System.Text

Namespace Mdl

#Region "MDLMethodPositionRegion class"
    Public Class MDLMethodPositionRegion


#Region "private variables"
        Private _name As String
        ''' <summary>
        ''' Column by default; the constructors set it, CopySettingsFrom copies it, and BagIO reads
        ''' and writes it under the key "FillOrder".
        ''' </summary>
        Private _fillOrder As FillOrder
        Private _anchor As AnchorPosition
        Private _useVialSize As UseVialSize = UseVialSize.AnySize
        Private _rack As RegionRackType
        Private _pooling As PositionPooling
        Private _color As Color
        Private _positionVariables As MDLMethodPositionVariableList
        ''' <summary>
        ''' Upper bound 1 gives exactly two slots: index 0 is the first sort key and index 1 the
        ''' secondary key. Loops below rely on GetUpperBound or a literal 1 and would need changing
        ''' together.
        ''' </summary>
        Private _positioningSortOrder(1) As PositioningSortData
#End Region

#Region "Properties"
        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public Property Rack() As RegionRackType
            Get
                Return _rack
            End Get
            Set(ByVal Value As RegionRackType)
                _rack = Value
            End Set
        End Property

        Public Property FillOrder() As FillOrder
            Get
                Return _fillOrder
            End Get
            Set(ByVal Value As FillOrder)
                _fillOrder = Value
            End Set
        End Property

        Public Property Color() As Color
            Get
                Return _color
            End Get
            Set(ByVal Value As Color)
                _color = Value
            End Set
        End Property

        ''' <summary>
        ''' Known colors round-trip by name and other colors as "R;G;B" text; alpha is not kept. For
        ''' example, Color.FromArgb(10, 20, 30) gives "10;20;30", while Color.Red gives "Red".
        ''' </summary>
        Public Property ColorString() As String
            Get
                Dim knownValue As KnownColor = _color.ToKnownColor()
                ' ToKnownColor returns 0 when the color was not created from a known color, so
                ' only then is the numeric form used.
                If CInt(knownValue) = 0 Then
                    Return _color.R.ToString() + ";" + _color.G.ToString() + ";" + _color.B.ToString()
                Else
                    Return knownValue.ToString()
                End If
            End Get
            Set(ByVal Value As String)
                ' Exactly three digit runs are read as red, green and blue; any other text is
                ' treated as a color name, so "10;20;30" becomes FromArgb(10, 20, 30) and "Red"
                ' becomes FromName("Red").
                Dim matches As MatchCollection = Regex.Matches(Value, "\d+")
                If matches.Count = 3 Then
                    _color = Color.FromArgb(CInt(matches(0).ToString()), CInt(matches(1).ToString()), CInt(matches(2).ToString()))
                Else
                    _color = Color.FromName(Value)
                End If
            End Set
        End Property

        Public Property AnchorPosition() As AnchorPosition
            Get
                Return _anchor
            End Get
            Set(ByVal Value As AnchorPosition)
                _anchor = Value
            End Set
        End Property

        Public Property UseVialSize() As UseVialSize
            Get
                Return _useVialSize
            End Get
            Set(ByVal Value As UseVialSize)
                _useVialSize = Value
            End Set
        End Property

        Public Property Pooling() As PositionPooling
            Get
                Return _pooling
            End Get
            Set(ByVal Value As PositionPooling)
                _pooling = Value
            End Set
        End Property

        Public ReadOnly Property PositionVariables() As MDLMethodPositionVariableList
            Get
                Return _positionVariables
            End Get
        End Property

        ''' <summary>
        ''' Default indexer over the two sort keys; only 0 and 1 are valid, and any other index
        ''' throws IndexOutOfRangeException from the array.
        ''' </summary>
        Default Public Property PositioningSortOrder(ByVal sortKeyIndex As Integer) As PositioningSortData
            Get
                Return _positioningSortOrder(sortKeyIndex)
            End Get
            Set(ByVal Value As PositioningSortData)
                _positioningSortOrder(sortKeyIndex) = Value
            End Set
        End Property
#End Region

#Region "public methods"
        ''' <summary>
        ''' Leaves every field unset; Clone uses it and then fills the name, settings, sort keys and
        ''' variable list itself.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Defaults to sorting first by "Content" ascending, with an empty second key that stands
        ''' for no secondary sort.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal color As Color)
            _name = name
            _color = color
            _rack = RegionRackType.AnyRack
            _fillOrder = FillOrder.Column
            _anchor = AnchorPosition.BottomLeft
            _useVialSize = UseVialSize.AnySize
            _pooling = PositionPooling.Default
            _positioningSortOrder(0) = New PositioningSortData("Content", SortOrder.Ascending)
            _positioningSortOrder(1) = New PositioningSortData()
            _positionVariables = New MDLMethodPositionVariableList()
        End Sub

        ''' <summary>
        ''' Runs the basic constructor first so pooling, the sort keys and the variable list get
        ''' their defaults, then overrides four settings.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal rack As RegionRackType, ByVal useVialSize As UseVialSize, ByVal fillOrder As FillOrder, ByVal color As Color, ByVal anchor As AnchorPosition)
            Me.New(name, color)
            _fillOrder = fillOrder
            _rack = rack
            _useVialSize = useVialSize
            _anchor = anchor
        End Sub

        ''' <summary>
        ''' A variable that belongs to a sub-method is added with that sub-method passed as an extra
        ''' argument to the list's Add.
        ''' </summary>
        Public Sub AddPositionVariable(ByVal positionVariable As MDLMethodPositionVariable)
            If positionVariable.UsedInSubMethod Is Nothing Then
                _positionVariables.Add(positionVariable)
            Else
                _positionVariables.Add(positionVariable, positionVariable.UsedInSubMethod)
            End If
        End Sub

        Public Sub RemovePositionVariable(ByVal key As String)
            _positionVariables.Remove(key)
        End Sub

        ''' <summary>
        ''' Replaces the list rather than emptying it, so a reference taken earlier from
        ''' PositionVariables still holds the old entries.
        ''' </summary>
        Public Sub ClearPositions()
            _positionVariables = New MDLMethodPositionVariableList()
        End Sub
#End Region

#Region "copy / clone methods"
        ''' <summary>
        ''' Copies the placement settings and sort keys but not the name or the position variables.
        ''' Sort keys are cloned so that later edits to one region do not change the other; both
        ''' source slots must be filled.
        ''' </summary>
        Public Sub CopySettingsFrom(ByVal sourceRegion As MDLMethodPositionRegion)
            _rack = sourceRegion._rack
            _fillOrder = sourceRegion._fillOrder
            _color = sourceRegion._color
            _anchor = sourceRegion._anchor
            _useVialSize = sourceRegion._useVialSize
            _pooling = sourceRegion._pooling
            Dim i As Integer
            For i = 0 To _positioningSortOrder.GetUpperBound(0)
                _positioningSortOrder(i) = sourceRegion._positioningSortOrder(i).Clone()
            Next
        End Sub

        ''' <summary>
        ''' Checks the same settings that CopySettingsFrom copies and ignores the name and
        ''' variables. Sort keys use PositioningSortData.Equals, so property names match regardless
        ''' of case.
        ''' </summary>
        Public Function AreSettingsEqual(ByVal compareRegion As MDLMethodPositionRegion) As Boolean
            If _rack <> compareRegion._rack Then
                Return False
            End If

            If _fillorder <> compareRegion._fillorder Then
                Return False
            End If

            If Not _color.Equals(compareRegion._color) Then
                Return False
            End If

            If _anchor <> compareRegion._anchor Then
                Return False
            End If

            If _useVialSize <> compareRegion._useVialSize Then
                Return False
            End If

            If _pooling <> compareRegion._pooling Then
                Return False
            End If

            Dim i As Integer
            For i = 0 To _positioningSortOrder.GetUpperBound(0)
                If Not (_positioningSortOrder(i).Equals(compareRegion._positioningSortOrder(i))) Then
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' The new region gets this name, copied settings and cloned sort keys, and a variable list
        ''' produced by the list's own Clone.
        ''' </summary>
        Public Function Clone() As MDLMethodPositionRegion
            Dim newRegion As MDLMethodPositionRegion = New MDLMethodPositionRegion()
            newRegion._name = Name
            newRegion.CopySettingsFrom(Me)
            newRegion._positionVariables = CType(_positionVariables.Clone(), MDLMethodPositionVariableList)
            Return newRegion
        End Function
#End Region

#Region "BagIO"
        ''' <summary>
        ''' For example, rack AnyRack and name "A" give "AnyRack:A".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return _rack.ToString() + ":" + _name
        End Function

        ''' <summary>
        ''' Returns True when the region's bag existed before the call; this is checked first
        ''' because GetOrCreateXmlBag creates a missing bag.
        ''' </summary>
        Public Function BagIO(ByVal template As XmlBagCollection, ByVal direction As BagIODirection) As Boolean
            Dim update As Boolean = template.ContainsBag("_Region:" + _name)

            Dim bag As XmlBag = template.GetOrCreateXmlBag("_Region:" + _name)

            Dim str As String

            If direction = BagIODirection.FromBag Then
                Try
                    ' Each read passes the current value as the default, so a missing key keeps
                    ' the current setting. Enum names are parsed case-insensitively.
                    str = bag.GetString("FillOrder", _fillOrder.ToString())
                    _fillOrder = CType([Enum].Parse(GetType(FillOrder), str, True), FillOrder)

                    str = bag.GetString("Anchor", _anchor.ToString())
                    _anchor = CType([Enum].Parse(GetType(AnchorPosition), str, True), AnchorPosition)

                    str = bag.GetString("Rack", _rack.ToString())
                    _rack = CType([Enum].Parse(GetType(RegionRackType), str, True), RegionRackType)

                    str = bag.GetString("UseVialSize", _useVialSize.ToString())
                    _useVialSize = CType([Enum].Parse(GetType(UseVialSize), str, True), UseVialSize)

                    str = bag.GetString("Pooling", _pooling.ToString())
                    _pooling = CType([Enum].Parse(GetType(PositionPooling), str, True), PositionPooling)

                    ' An unparsable value throws and is shown to the user; settings after the
                    ' failing one keep their earlier values, while the sort keys below are still
                    ' processed.
                    ColorString = bag.GetString("Color", ColorString)
                Catch ex As Exception
                    ControlSoftware.ShowExceptionMessage(ex)
                End Try
            Else
                bag.SetString("FillOrder", _fillOrder.ToString())
                bag.SetString("Anchor", _anchor.ToString())
                bag.SetString("Rack", _rack.ToString())
                bag.SetString("UseVialSize", _useVialSize.ToString())
                bag.SetString("Pooling", _pooling.ToString())
                bag.SetString("Color", ColorString)
            End If

            Dim i As Integer
            ' Sort keys use the prefixes "Sort1" and "Sort2", which gives keys such as "Sort1Name"
            ' and "Sort2Ascending".
            For i = 0 To _positioningSortOrder.GetUpperBound(0)
                _positioningSortOrder(i).BagIO(bag, "Sort" + (i + 1).ToString(), direction)
            Next

            Return update
        End Function
#End Region

#Region "sorting / printout"
        ''' <summary>
        ''' Each variable receives its position in enumeration order and the two sort property names
        ''' before the array is taken and sorted. The comparer receives only the two sort orders, so
        ''' preparation must run before Array.Sort.
        ''' </summary>
        Public Function GetSortedPositionArray() As MDLMethodPositionVariable()
            Dim index As Integer = 0
            Dim positionVariable As MDLMethodPositionVariable
            For Each positionVariable In _positionVariables
                positionVariable.PrepareForSort(index, _positioningSortOrder(0).PropertyName, _positioningSortOrder(1).PropertyName)
                index += 1
            Next

            Dim positions As MDLMethodPositionVariable() = _positionVariables.GetPositionArray()
            Array.Sort(positions, New MDLMethodPositionVariable.MDLMethodPositionVariableComparer(_positioningSortOrder(0).SortOrder, _positioningSortOrder(1).SortOrder))
            Return positions
        End Function

        ''' <summary>
        ''' Builds a list of property names with no duplicates. The localized content name goes
        ''' first, then each non-empty sort key name not yet present, then every property of every
        ''' variable that is not yet present.
        ''' </summary>
        Public Function GetPositionPropertyList() As String()
            Dim i As Integer
            Dim prop As MDLMethodPositionProperty
            Dim variable As MDLMethodPositionVariable
            Dim properties As IndexedHashtable = New IndexedHashtable()

            StringTable.GetString(StringResourceId.NoneSortOrder)
            Dim propertyName As String = StringTable.GetString(StringResourceId.ContentPropertyName)
            properties.Add(propertyName, New MDLMethodPositionProperty(propertyName, propertyName))

            For i = 0 To 1
                propertyName = _positioningSortOrder(i).PropertyName
                ' Empty sort key names mean no sort and are skipped; ContainsKey prevents a second
                ' entry when a sort key repeats a name already listed.
                If propertyName <> "" AndAlso Not properties.ContainsKey(propertyName) Then
                    properties.Add(propertyName, New MDLMethodPositionProperty(propertyName, propertyName))
                End If
            Next

            For Each variable In _positionVariables
                For Each prop In variable.Properties
                    ' When several variables share a property name, the first variable's property
                    ' object is kept.
                    If Not properties.ContainsKey(prop.Name) Then
                        properties.Add(prop.Name, prop)
                    End If
                Next
            Next

            ' The array has exactly one slot per collected property, so an empty variable list
            ' still yields at least the content name.
            Dim result(properties.Count - 1) As String
            i = 0
            For Each prop In properties
                result(i) = prop.Name
                i += 1
            Next

            Return result
        End Function

        ''' <summary>
        ''' Writes a heading and a four-column table: a header row and a value row for color, fill
        ''' order, anchor and rack, then a header row and a value row for vial size, pooling and the
        ''' two sort keys. Enum values become display text through EnumToResourceMap.
        ''' </summary>
        Friend Sub AppendPrintoutHTML(ByVal htmlBuilder As StringBuilder)
            Dim fillOrderMap As EnumToResourceMap = New EnumToResourceMap(GetType(FillOrder))
            Dim anchorMap As EnumToResourceMap = New EnumToResourceMap(GetType(AnchorPosition))
            Dim rackMap As EnumToResourceMap = New EnumToResourceMap(GetType(RegionRackType))
            Dim vialSizeMap As EnumToResourceMap = New EnumToResourceMap(GetType(UseVialSize))
            Dim poolingMap As EnumToResourceMap = New EnumToResourceMap(GetType(PositionPooling))

            htmlBuilder.AppendFormat("<h2>{0}</h2>", StringTable.GetString(OneParameterStringResourceId.PrintRegionName, _name))
            htmlBuilder.Append("<table border='0'>")

            htmlBuilder.Append("<tr>")
            htmlBuilder.AppendFormat("<th>{0}&#160;&#160;&#160;</th>", StringTable.GetString(StringResourceId.AutoPosColumnColor))
            htmlBuilder.AppendFormat("<th>{0}&#160;&#160;&#160;</th>", StringTable.GetString(StringResourceId.AutoPosColumnOrientation))
            htmlBuilder.AppendFormat("<th>{0}&#160;&#160;&#160;</th>", StringTable.GetString(StringResourceId.AutoPosColumnAnchor))
            htmlBuilder.AppendFormat("<th>{0}</th>", StringTable.GetString(StringResourceId.AutoPosColumnRack))
            htmlBuilder.Append("</tr>")

            htmlBuilder.Append("<tr>")
            ' The mask drops the alpha byte before hex formatting. For example, FromArgb(255, 0,
            ' 128, 255) has ToArgb &HFF0080FF, the mask gives &H0080FF, and the swatch color is
            ' "0080FF". For a color that is not a known color, the label is the text of KnownColor
            ' value 0.
            htmlBuilder.AppendFormat("<td><span style='background:#{0}'>&#160;&#160;&#160;&#160;&#160;</span>&#160;{1}&#160;&#160;&#160;</td>", (_color.ToArgb() And &HFFFFFF).ToString("X6"), _color.ToKnownColor().ToString())
            htmlBuilder.AppendFormat("<td>{0}&#160;&#160;&#160;</td>", fillOrderMap.GetStringFromEnumValue(CInt(_fillOrder)))
            htmlBuilder.AppendFormat("<td>{0}&#160;&#160;&#160;</td>", anchorMap.GetStringFromEnumValue(CInt(_anchor)))
            htmlBuilder.AppendFormat("<td>{0}</td>", rackMap.GetStringFromEnumValue(CInt(_rack)))
            htmlBuilder.Append("</tr>")

            htmlBuilder.Append("<tr>")
            htmlBuilder.AppendFormat("<th>{0}&#160;&#160;&#160;</th>", StringTable.GetString(StringResourceId.AutoPosColumnVialSize))
            htmlBuilder.AppendFormat("<th>{0}&#160;&#160;&#160;</th>", StringTable.GetString(StringResourceId.AutoPosColumnPooling))
            htmlBuilder.AppendFormat("<th>{0}&#160;&#160;&#160;</th>", StringTable.GetString(StringResourceId.AutoPosColumnFirstSortBy))
            htmlBuilder.AppendFormat("<th>{0}</th>", StringTable.GetString(StringResourceId.AutoPosColumnThenSortBy))
            htmlBuilder.Append("</tr>")

            htmlBuilder.Append("<tr>")
            htmlBuilder.AppendFormat("<td>{0}&#160;&#160;&#160;</td>", vialSizeMap.GetStringFromEnumValue(CInt(_useVialSize)))
            htmlBuilder.AppendFormat("<td>{0}&#160;&#160;&#160;</td>", poolingMap.GetStringFromEnumValue(CInt(_pooling)))
            Dim i As Integer
            For i = 0 To 1
                ' An empty sort key prints the "none" text; otherwise the property name is
                ' followed by the ascending or descending suffix.
                If _positioningSortOrder(i).PropertyName = "" Then
                    htmlBuilder.AppendFormat("<td>{0}&#160;&#160;&#160;</td>", StringTable.GetString(StringResourceId.NoneSortOrder))
                Else
                    htmlBuilder.Append("<td>")
                    htmlBuilder.Append(_positioningSortOrder(i).PropertyName)
                    If _positioningSortOrder(i).SortOrder = SortOrder.Ascending Then
                        htmlBuilder.Append(StringTable.GetString(StringResourceId.AscendingSuffix))
                    Else
                        htmlBuilder.Append(StringTable.GetString(StringResourceId.DescendingSuffix))
                    End If
                    htmlBuilder.Append("</td>")
                End If
            Next
            htmlBuilder.Append("</tr>")

            htmlBuilder.Append("</table>")
        End Sub
#End Region

#Region "PositioningSortData class"
        ''' <summary>
        ''' One sort key: a property name plus a direction, where an empty name means no sort. The
        ''' constructor and the setter trim the name.
        ''' </summary>
        Public Class PositioningSortData
            Private _propertyName As String
            Private _sortOrder As SortOrder

            Public Property PropertyName() As String
                Get
                    Return _propertyName
                End Get
                Set(ByVal Value As String)
                    _propertyName = Value.Trim()
                End Set
            End Property

            Public Property SortOrder() As SortOrder
                Get
                    Return _sortOrder
                End Get
                Set(ByVal Value As SortOrder)
                    _sortOrder = Value
                End Set
            End Property

            Public Sub New(ByVal name As String, ByVal order As SortOrder)
                _propertyName = name.Trim()
                _sortOrder = order
            End Sub

            ''' <summary>
            ''' The empty key that stands for no secondary sort.
            ''' </summary>
            Public Sub New()
                _propertyName = ""
                _sortOrder = SortOrder.Ascending
            End Sub

            ''' <summary>
            ''' Direction is stored as a boolean that is True for ascending. On reading, the current
            ''' values are the defaults, so missing keys change nothing, and any False value gives
            ''' Descending.
            ''' </summary>
            Public Sub BagIO(ByVal bag As XmlBag, ByVal keyPrefix As String, ByVal direction As BagIODirection)
                If direction = BagIODirection.FromBag Then
                    _propertyName = bag.GetString(keyPrefix + "Name", _propertyName)
                    If bag.GetBoolean(keyPrefix + "Ascending", _sortOrder = SortOrder.Ascending) Then
                        _sortOrder = SortOrder.Ascending
                    Else
                        _sortOrder = SortOrder.Descending
                    End If
                Else
                    bag.SetString(keyPrefix + "Name", _propertyName)
                    bag.SetBoolean(keyPrefix + "Ascending", _sortOrder = SortOrder.Ascending)
                End If
            End Sub

            Public Function Clone() As PositioningSortData
                Return New PositioningSortData(_propertyName, _sortOrder)
            End Function

            ''' <summary>
            ''' Overloads rather than overrides Object.Equals, so only calls typed as
            ''' PositioningSortData reach it. For example, "content" ascending equals "Content"
            ''' ascending, but differing directions never match.
            ''' </summary>
            Public Overloads Function Equals(ByVal data As PositioningSortData) As Boolean
                Return String.Compare(_propertyName, data._propertyName, True) = 0 AndAlso _sortOrder = data._sortOrder
            End Function
        End Class
#End Region

    End Class
#End Region

End Namespace
