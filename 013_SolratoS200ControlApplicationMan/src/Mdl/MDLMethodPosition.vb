' Models one method position: a slot to which one or more position variables are pooled, with a
' summed volume, an optional vial and an optional colouring region. The constructor copies its
' settings from the first variable and then pools that variable through PoolPositionVariable. Any
' later variables go through the same method, which links each one back to this position. The
' nested comparer orders positions for display by vial name, volume, content, region, a named
' property or SortIndex. SortIndex breaks any tie before the order is applied.
Option Explicit On 
Option Strict On

Imports System.Drawing
Imports System.Collections
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Solrato.Windows.Forms.RackTray

Namespace Mdl

#Region "MDLMethodPosition class"

    ''' <summary>
    ''' The flags Pool, Full, Exact and MixPosition are fixed at construction from the first pooled
    ''' variable. Volume and Content keep changing as further variables are pooled.
    ''' </summary>
    Public Class MDLMethodPosition

#Region "Private fields"
        Private _vial As Vial
        Private _volume As Integer
        Private _mixPosition As Boolean
        Private _mixVolume As Integer
        Private _region As MDLMethodPositionRegion
        Private _key As String
        Private _content As String
        Private _pool As Boolean
        Private _full As Boolean
        Private _exact As Boolean
        Private _locked As Boolean
        Private _sortIndex As Integer
        ''' <summary>
        ''' The constructor replaces this initial list, so each instance starts with an empty list
        ''' before its first variable is pooled.
        ''' </summary>
        Private _pooledPositions As ArrayList = New ArrayList()
        Private _properties As MDLMethodPositionPropertyList = New MDLMethodPositionPropertyList()
#End Region

#Region "public properties"
        Public ReadOnly Property Key() As String
            Get
                Return _key
            End Get
        End Property

        Public Property Volume() As Integer
            Get
                Return _volume
            End Get
            Set(ByVal Value As Integer)
                _volume = Value
            End Set
        End Property

        Public ReadOnly Property MixPosition() As Boolean
            Get
                Return _mixPosition
            End Get
        End Property

        Public ReadOnly Property MixVolume() As Integer
            Get
                Return _mixVolume
            End Get
        End Property

        Public Property Region() As MDLMethodPositionRegion
            Get
                Return _region
            End Get
            Set(ByVal Value As MDLMethodPositionRegion)
                _region = Value
            End Set
        End Property

        ''' <summary>
        ''' Positions with no region yet are drawn in MistyRose, so unassigned positions stand out
        ''' from every region colour.
        ''' </summary>
        Public ReadOnly Property Color() As Color
            Get
                If _region Is Nothing Then
                    Return Color.MistyRose
                Else
                    Return _region.Color
                End If
            End Get
        End Property

        Public ReadOnly Property Pool() As Boolean
            Get
                Return _pool
            End Get
        End Property

        Public ReadOnly Property Full() As Boolean
            Get
                Return _full
            End Get
        End Property

        Public ReadOnly Property Exact() As Boolean
            Get
                Return _exact
            End Get
        End Property

        ''' <summary>
        ''' Locking is pushed down to every pooled variable. Each pooled variable then reports the
        ''' same lock state as this position until one of them is changed directly.
        ''' </summary>
        Public Property Locked() As Boolean
            Get
                Return _locked
            End Get
            Set(ByVal Value As Boolean)
                _locked = Value
                Dim position As MDLMethodPositionVariable
                For Each position In _pooledPositions
                    position.Locked = Value
                Next
            End Set
        End Property

        Public Property Vial() As Vial
            Get
                Return _vial
            End Get
            Set(ByVal Value As Vial)
                _vial = Value
            End Set
        End Property

        Public ReadOnly Property Content() As String
            Get
                Return _content
            End Get
        End Property

        Public ReadOnly Property PooledPositions() As ArrayList
            Get
                Return _pooledPositions
            End Get
        End Property

        Public Property Properties() As MDLMethodPositionPropertyList
            Get
                Return _properties
            End Get
            Set(ByVal Value As MDLMethodPositionPropertyList)
                _properties = Value
            End Set
        End Property

        Public Property SortIndex() As Integer
            Get
                Return _sortIndex
            End Get
            Set(ByVal Value As Integer)
                _sortIndex = Value
            End Set
        End Property

        ''' <summary>
        ''' Joins the content, the region name and each property name, each followed by a line feed,
        ''' then the vial's full name if a vial is set. Two positions give equal keys only when all
        ''' these parts match in the same order. For example, content "A", region "R", one property
        ''' "P" and no vial give "A\nR\nP\n".
        ''' </summary>
        Public ReadOnly Property SaveKey() As String
            Get
                Dim builder As StringBuilder = New StringBuilder()
                builder.Append(_content)
                builder.Append(ControlChars.Lf)
                builder.Append(_region.Name)
                builder.Append(ControlChars.Lf)
                Dim prop As MDLMethodPositionProperty
                For Each prop In _properties
                    builder.Append(prop.Name)
                    builder.Append(ControlChars.Lf)
                Next

                If Not (_vial Is Nothing) Then
                    builder.Append(_vial.FullName)
                End If

                Return builder.ToString()
            End Get
        End Property
#End Region

#Region "methods"
        ''' <summary>
        ''' Volume starts at zero and is then raised by the first variable's volume inside
        ''' PoolPositionVariable. Volume therefore always equals the sum of the pooled variables'
        ''' volumes.
        ''' </summary>
        Public Sub New(ByVal key As String, ByVal position As MDLMethodPositionVariable)
            _key = key
            _content = position.Content
            _volume = 0
            _pool = position.Pool
            _full = position.Full
            _exact = position.Exact
            _locked = position.Locked
            _mixPosition = position.MixPosition
            _mixVolume = position.MixVolume
            _region = Nothing
            _pooledPositions = New ArrayList()
            _properties = position.Properties
            ' Runs while _pooledPositions is still empty, so even a mix position accepts this
            ' first variable.
            PoolPositionVariable(position)
        End Sub

        ''' <summary>
        ''' A mix position may hold only one variable. Pooling a second one raises
        ''' MixPositionsCannotBePooled before any state is changed.
        ''' </summary>
        Public Sub PoolPositionVariable(ByVal positionVariable As MDLMethodPositionVariable)
            If _mixPosition AndAlso _pooledPositions.Count >= 1 Then
                Throw New MDLException(MDLExceptionType.MixPositionsCannotBePooled)
            End If

            ' Until a vial is assigned, each newly pooled variable overwrites the content, so the
            ' last pooled variable's content wins. After a vial is set, the content stays fixed.
            If _vial Is Nothing Then
                _content = positionVariable.Content
            End If
            ' Records the back link so the variable can find the position it was mapped to.
            positionVariable.MappedToMethodPosition = Me
            _volume += positionVariable.Volume
            _pooledPositions.Add(positionVariable)
        End Sub
#End Region

#Region "MDLMethodPositionComparer class"
        ''' <summary>
        ''' Sorts MDLMethodPosition objects for an ArrayList or Array sort. Both arguments must be
        ''' MDLMethodPosition instances, because Compare casts them without checking.
        ''' </summary>
        Public Class MDLMethodPositionComparer
            Implements IComparer

#Region "Private fields"
            ''' <summary>
            ''' Splits a vial name such as "R1A12" into a rack/row prefix "R1A" and a numeric part
            ''' "12". The numbers can then be compared as integers instead of as text.
            ''' </summary>
            Private _positionRegex As Regex = New Regex("(?<prefix>R\d\s*[A-Z])(?<num>\d+)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Private _sortBy As MDLMethodPositionSortBy
            Private _order As SortOrder
            Private _sortByPropertyName As String
#End Region

#Region "methods"
            Public Sub New(ByVal sortBy As MDLMethodPositionSortBy, ByVal order As SortOrder)
                _sortBy = sortBy
                _order = order
                _sortByPropertyName = ""
            End Sub

            ''' <summary>
            ''' Selects CustomProperty mode. The given property name is looked up in each position's
            ''' Properties.
            ''' </summary>
            Public Sub New(ByVal sortByPropertyName As String, ByVal order As SortOrder)
                _sortBy = MDLMethodPositionSortBy.CustomProperty
                _sortByPropertyName = sortByPropertyName
                _order = order
            End Sub

            ''' <summary>
            ''' When both names match the pattern, prefixes are compared as strings and equal
            ''' prefixes fall back to numbers. For example, "R1A9" vs "R1A10" gives 9 - 10 = -1, so
            ''' A9 sorts first. A name that matches always sorts after one that does not. When
            ''' neither matches, the names are compared as text, ignoring case.
            ''' </summary>
            Private Function ComparePositions(ByVal text1 As String, ByVal text2 As String) As Integer
                Dim match1 As Match = _positionRegex.Match(text1)
                Dim match2 As Match = _positionRegex.Match(text2)

                If match1.Success AndAlso match2.Success Then
                    Dim x As Integer = String.Compare(match1.Groups("prefix").Value, match2.Groups("prefix").Value)
                    If x = 0 Then
                        Return CInt(match1.Groups("num").Value) - CInt(match2.Groups("num").Value)
                    Else
                        Return x
                    End If
                ElseIf match1.Success Then
                    Return 1
                ElseIf match2.Success Then
                    Return -1
                Else
                    Return String.Compare(text1, text2, True)
                End If
            End Function

            Private Function DoCompare(ByVal x As MDLMethodPosition, ByVal y As MDLMethodPosition) As Integer
                Select Case _sortBy
                    Case MDLMethodPositionSortBy.Position
                        ' Positions without a vial come before positions with one, and two
                        ' vial-less positions count as equal here.
                        If x.Vial Is Nothing Then
                            If y.Vial Is Nothing Then
                                Return 0
                            Else
                                Return -1
                            End If
                        Else
                            If y.Vial Is Nothing Then
                                Return 1
                            Else
                                Return ComparePositions(x.Vial.FullName, y.Vial.FullName)
                            End If
                        End If

                    ' The effective volume is 0 for a mix position, the vial's RequiredVolume when
                    ' a vial is set, and the pooled Volume otherwise. For example, a mix position
                    ' holding 50 against a vial needing 30 gives 0 - 30, so the mix position sorts
                    ' first.
                    Case MDLMethodPositionSortBy.Volume
                        Dim xVolume As Integer = x.Volume
                        Dim yVolume As Integer = y.Volume
                        If x.MixPosition Then
                            xVolume = 0
                        ElseIf Not (x.Vial Is Nothing) Then
                            xVolume = x.Vial.RequiredVolume
                        End If
                        If y.MixPosition Then
                            yVolume = 0
                        ElseIf Not (y.Vial Is Nothing) Then
                            yVolume = y.Vial.RequiredVolume
                        End If

                        Return xVolume - yVolume

                    Case MDLMethodPositionSortBy.Content
                        Return String.Compare(x.Content, y.Content, True)

                    Case MDLMethodPositionSortBy.Region
                        Return String.Compare(x.Region.Name, y.Region.Name, True)

                    ' Positions lacking the property sort first. Numeric values sort before text
                    ' values. Two numbers are compared by the sign of their difference, so only
                    ' -1, 0 or 1 is returned. Two texts are compared ignoring case.
                    Case MDLMethodPositionSortBy.CustomProperty
                        Dim px As MDLMethodPositionProperty = Nothing
                        Dim py As MDLMethodPositionProperty = Nothing
                        If x.Properties.Contains(_sortByPropertyName) Then
                            px = x.Properties(_sortByPropertyName)
                        End If
                        If y.Properties.Contains(_sortByPropertyName) Then
                            py = y.Properties(_sortByPropertyName)
                        End If

                        If px Is Nothing Then
                            If py Is Nothing Then
                                Return 0
                            Else
                                Return -1
                            End If
                        Else
                            If py Is Nothing Then
                                Return 1
                            Else
                                If px.IsNumeric Then
                                    If py.IsNumeric Then
                                        Return System.Math.Sign(px.NumericValue - py.NumericValue)
                                    Else
                                        Return -1
                                    End If
                                Else
                                    If py.IsNumeric Then
                                        Return 1
                                    Else
                                        Return String.Compare(px.TextValue, py.TextValue, True)
                                    End If
                                End If
                            End If
                        End If

                    Case MDLMethodPositionSortBy.SortIndex
                        Return x.SortIndex - y.SortIndex

                    Case Else
                        Return 0

                End Select
            End Function

            ''' <summary>
            ''' Ties from the chosen key fall back to SortIndex. Descending order then negates the
            ''' combined result, so the tie-breaker is reversed as well.
            ''' </summary>
            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim compareValue As Integer = DoCompare(CType(x, MDLMethodPosition), CType(y, MDLMethodPosition))
                If compareValue = 0 Then
                    compareValue = CType(x, MDLMethodPosition).SortIndex - CType(y, MDLMethodPosition).SortIndex
                End If

                If Me._order = SortOrder.Descending Then
                    Return -compareValue
                Else
                    Return compareValue
                End If
            End Function
#End Region

        End Class
#End Region

    End Class

#End Region

End Namespace
