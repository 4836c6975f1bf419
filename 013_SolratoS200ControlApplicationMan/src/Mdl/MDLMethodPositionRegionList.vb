' Keeps the regions of a method's position layout in a keyed collection whose order can be
' rearranged by name, by another list or from a stored bag. Region order is saved to a
' "_RegionIndex" bag as a tab-separated name list, read back from it, and each region then runs
' its own bag IO. The HTML printout also uses this order. Adding regions or calling SetRegionOrder
' raises a client-update flag, and loading from a bag clears it.
Imports Solrato.S200.Control.InstrumentManagement
Imports System.Text
Imports System.Math
Imports System.Collections.Generic
Imports System.Drawing

Namespace Mdl
Public Class MDLMethodPositionRegionList
    Inherits IndexedHashtable

    Private _updatedByClient As Boolean = False

    ''' <summary>
    ''' The position region list constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Passes a case-insensitive invariant-culture comparer to the base collection.
        MyBase.New(StringComparer.InvariantCultureIgnoreCase)
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal name As String) As MDLMethodPositionRegion
        Get
            Return DirectCast(MyBase.Item(name), MDLMethodPositionRegion)
        End Get
    End Property
    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As MDLMethodPositionRegion
        Get
            Return DirectCast(MyBase.Item(index), MDLMethodPositionRegion)
        End Get
    End Property

    ''' <summary>
    ''' Add an new position region to the region list
    ''' </summary>
    ''' <param name="region">the new MDLMethodPositionRegion to add</param>
    ''' <remarks></remarks>
    Public Overloads Sub Add(ByVal region As MDLMethodPositionRegion)
        ' Keys the region by its own Name and marks the list as changed by the client.
        MyBase.Add(region.Name, region)
        _updatedByClient = True
    End Sub

    Friend Property UpdatedByClient() As Boolean
        Get
            Return _updatedByClient
        End Get
        Set(ByVal Value As Boolean)
            _updatedByClient = Value
        End Set
    End Property

    Public Function ContainsRegion(ByVal name As String) As Boolean
        Return MyBase.ContainsKey(name.ToUpper)
    End Function

    Public Sub ClearPositions()
        Dim r As MDLMethodPositionRegion
        For Each r In Me.Values
            r.ClearPositions()
        Next r
    End Sub

    ''' <summary>
    ''' Shallow copy: the new list holds the same region objects, so a change to a region through
    ''' either list shows in both. Add leaves the new list flagged as updated unless the source is
    ''' empty.
    ''' </summary>
    Public Function Clone() As MDLMethodPositionRegionList
        Dim regionList As New MDLMethodPositionRegionList
        For Each sourceRegion As MDLMethodPositionRegion In Me.Values
            regionList.Add(sourceRegion)
        Next

        Return regionList
    End Function

    ''' <summary>
    ''' Create a deep copy this instance and its MDLMethodPositionRegion members
    ''' </summary>
    ''' <returns>a copy of this instance</returns>
    ''' <remarks>Each MDLMethodPositionRegion of this list is also individually deep copied by invoking MDLMethodPositionRegion.Clone()</remarks>
    Public Function DeepClone() As MDLMethodPositionRegionList
        Dim regionList As New MDLMethodPositionRegionList
        For Each sourceRegion As MDLMethodPositionRegion In Me.Values
            ' As with Clone, Add leaves the copy flagged as updated.
            regionList.Add(sourceRegion.Clone())
        Next
        Return regionList

    End Function

    ''' <summary>
    ''' Copies settings from same-named source regions and moves each matched region to a running
    ''' index that counts only matches. With source order C, A and this list A, B, C, C goes to
    ''' index 0 and A to index 1. B is absent from the source, so it is neither updated nor moved
    ''' explicitly.
    ''' </summary>
    Public Sub CopySettingsFrom(ByVal sourceRegions As MDLMethodPositionRegionList)
        Dim index As Integer = 0

        For Each sourceRegion As MDLMethodPositionRegion In sourceRegions
            If ContainsRegion(sourceRegion.Name) Then
                Dim targetRegion As MDLMethodPositionRegion = Me(sourceRegion.Name)
                targetRegion.CopySettingsFrom(sourceRegion)
                MoveToIndex(targetRegion, index)
                index += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Names not in the list are skipped without using up a slot, so {"B","X","A"} puts B at index
    ''' 0 and A at index 1. The flag is set even if nothing moved.
    ''' </summary>
    Public Sub SetRegionOrder(ByVal regionNameArray() As String)
        Dim index As Integer = 0

        For Each regionName As String In regionNameArray
            If Me.ContainsKey(regionName) Then
                Me.MoveKeyToIndex(regionName, index)
                index += 1
            End If
        Next

        _updatedByClient = True
    End Sub

    Public Sub SetRegionOrder(ByVal regionNameList As String)
        SetRegionOrder(regionNameList.Split(";"c))
    End Sub

    ''' <summary>
    ''' The result tells whether "_RegionIndex" existed before this call, since the check runs
    ''' before GetOrCreateXmlBag may create it.
    ''' </summary>
    Public Function BagIO(ByVal template As XmlBagCollection, ByVal direction As BagIODirection, Optional ByVal loadUndefinedRegionsForPrint As Boolean = False) As Boolean
        Dim regionIndexExists As Boolean
        Dim index As Integer = 0
        Dim regionName As String
        Dim region As MDLMethodPositionRegion
        Dim regionNames(Count - 1) As String
        Dim regionList As String
        Dim bag As XmlBag

        ' The tab-joined current names are what ToBag stores, and FromBag falls back to them when
        ' the bag has no RegionList.
        For Each region In Me.Values
            regionNames(index) = region.Name
            index += 1
        Next
        regionList = String.Join(vbTab, regionNames)

        regionIndexExists = template.ContainsBag("_RegionIndex")
        bag = template.GetOrCreateXmlBag("_RegionIndex")

        If direction = BagIODirection.FromBag Then
            regionList = bag.GetString("RegionList", regionList)
            regionNames = regionList.Split(ControlChars.Tab)
            index = 0
            For Each regionName In regionNames
                If Me.ContainsKey(regionName) Then
                    Me.MoveKeyToIndex(regionName, index)
                    index += 1
                End If
            Next
            ' Loading is not a client change, so the flag is cleared after reordering.
            _updatedByClient = False
            ' For printing, each stored name with no region gets a new green region. Add raises
            ' the flag, so it is cleared again.
            If loadUndefinedRegionsForPrint Then
                For Each regionName In regionNames
                    If Not Me.ContainsKey(regionName) Then
                        Add(New MDLMethodPositionRegion(regionName, Color.Green))
                    End If
                Next
                _updatedByClient = False
            End If
        Else
            bag.SetString("RegionList", regionList)
        End If

        ' Runs after reordering and after placeholder regions are added, so those regions also
        ' read their settings from the template.
        For Each region In Me.Values
            region.BagIO(template, direction)
        Next

        Return regionIndexExists
    End Function

    Public Function GetPrintoutHTML() As String
        Dim html As New StringBuilder()
        html.Append("<html><head><META http-equiv='Content-Type' content='text/html; charset=iso-8859-1'><style>html{font-family: Arial;} h1{font-size: 12pt;} h2{font-size: 10pt;} h3{font-size: 10pt;} h4{font-size: 10pt;} body{font-size: 10pt;} table{font-size: 10pt} table.subtable{width=300} table.information{width:100%} text{white-space: pre;} th{font-size:10pt;color:black;text-align:left}</style></head><body>")
        html.AppendFormat("<h1>{0}</h1>", StringTable.GetString(StringResourceId.PrintAutomaticPositioningHeadline))
        For Each region As MDLMethodPositionRegion In Me.Values
            region.AppendPrintoutHTML(html)
        Next
        html.Append("</body></html>")
        Return html.ToString()
    End Function

    ''' <summary>
    ''' Returns the 1-based position of the region whose name matches by case-sensitive Equals. With
    ''' regions A, B, C, "B" gives 2, and an unknown name gives Count, here 3.
    ''' </summary>
    Private Function GetPosition(ByVal name As String) As Integer
        Dim position As Integer = 1
        For Each region As MDLMethodPositionRegion In Me.Values
            If region.Name.Equals(name) Then
                Return position
            End If
            position += 1
        Next
        Return Count
    End Function
End Class
End Namespace
