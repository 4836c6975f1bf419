Imports Solrato.S200.Control.ApplicationManagement.Mdl
Imports Solrato.Windows.Forms.RackTray
'---
' Helper class for adding (splitted or pooled) vials to a position list
' Note: splitted and pooled vial behaves similar, the only differnce is that a pooled vial can contain more then one vial
'       content. Vial content differ in:
'       - position variables such as volume and property (and maybe additionally mixing methods)
'       - MUD vial
'---
Public Class MDLMethodPositionAllocator
  '---
  ' Stores the methodPositions for a given vial for different position variables, if the position variables 'fit' to 
  ' the same vial (contains the same data). Same data means they can be pooled in the same vial.
  '---
  Private Class VialContent
    ''' <summary>
    ''' Holds the position passed to the constructor first, then every split position in the order
    ''' it was added.
    ''' </summary>
    Private _methodPositions As Mdl.MDLMethodPositionList = New Mdl.MDLMethodPositionList
    Private ReadOnly _key As String
    ''' <summary>
    ''' Starts at 0 and is raised before use, so the first split key ends in "#S1".
    ''' </summary>
    Private _uniqueSplitIndex As Integer = 0

    Public Sub New(ByVal key As String, ByVal methodPosition As Mdl.MDLMethodPosition)
      _methodPositions.Add(methodPosition, key)
      _key = key
    End Sub

    '--- 
    ' Find the fitting vial for the given position variable. If nothing fits, returns nothing.
    '---
    Public Function FindFittingVial(ByVal positionVariable As Mdl.MDLMethodPositionVariable) As Mdl.MDLMethodPosition
      ' The first position in list order that fits wins. Pooling into it happens here as a side
      ' effect, so callers must not pool again.
      For Each poistion As Mdl.MDLMethodPosition In _methodPositions
        ' the following code makes sence because a position can only contain
        '  - one vial
        '  - one vial and an unified add. volume (because a unassigned position variable has no volume)
        If poistion.Vial Is Nothing Then
          ' A position without a vial accepts any variable, whatever its volume.
          poistion.PoolPositionVariable(positionVariable)
          Return poistion
        End If
        ' check 2
        If poistion.Vial.RemainingVolume >= positionVariable.Volume Then
          ' A vial whose remaining volume exactly equals the requested volume still fits.
          poistion.PoolPositionVariable(positionVariable)
          Return poistion
        End If
      Next
      Return Nothing
    End Function

    '---
    ' Adds a methodPosition that is the result of a splitting or pooling of the methodPosition passed in the constructor 
    '---
    Public Function AddAsSplittedVial(ByVal positionVariable As Mdl.MDLMethodPositionVariable) As Mdl.MDLMethodPosition
      ' The counter is never reset, so split keys stay unique within this content. Example: key
      ' "R1" yields "R1#S1", then "R1#S2".
      _uniqueSplitIndex += 1
      Dim splitKey As String = _key + "#S" + _uniqueSplitIndex.ToString()
      Dim newPosition As Mdl.MDLMethodPosition = New Mdl.MDLMethodPosition(splitKey, positionVariable)
      _methodPositions.Add(newPosition, splitKey)
      Return newPosition
    End Function

    Public Function FindPositionWithVial(ByVal vial As Vial) As Mdl.MDLMethodPosition
      For Each poistion As Mdl.MDLMethodPosition In _methodPositions
        If poistion.Vial Is vial Then
          Return poistion
        End If
      Next
      Return Nothing
    End Function
  End Class

  ''' <summary>
  ''' Maps a region name, compared case-insensitively with the invariant culture, to a Hashtable
  ''' of content key to VialContent. The same key in two regions gives two separate contents.
  ''' </summary>
  Private _regionSplitters As New Hashtable(CaseInsensitiveHashCodeProvider.DefaultInvariant, CaseInsensitiveComparer.DefaultInvariant)

  '---
  ' Searches and adds a splitted/pooled vial for the given position: Adds it to the given position list 
  ' and return the adder position.
  ' If the resulting position is splitted position, a key is a auto generated key, a reference containing
  ' the VialContent is kept for future requests.
  '
  ' If the resulting position is a new non pooled/splitted position and the position variable refers to 
  ' an item name (reagent or so), a new position is created.
  '--- 
  Public Function AddSplitOrPoolPosition(ByVal methodPositonList As Mdl.MDLMethodPositionList, ByVal positionVariable As Mdl.MDLMethodPositionVariable, ByVal key As String) As Mdl.MDLMethodPosition
    Dim regionSpliter As Hashtable = GetRegionSplitter(positionVariable.RegionName)
    If regionSpliter.ContainsKey(key) Then
      Dim existingContent As VialContent = CType(regionSpliter(key), VialContent)
      Dim fittingPosition As Mdl.MDLMethodPosition = existingContent.FindFittingVial(positionVariable)
      If fittingPosition Is Nothing Then
        ' nothing fits: add as splitted position
        fittingPosition = existingContent.AddAsSplittedVial(positionVariable)
        ' Only a new split position is added to the list. A pooled position is already listed,
        ' and adding its key again would duplicate it.
        methodPositonList.Add(fittingPosition, fittingPosition.Key)
      End If
      Return fittingPosition
    End If
    ' create new vial (might be required to create it)
    Dim newPosition As Mdl.MDLMethodPosition = New Mdl.MDLMethodPosition(key, positionVariable)
    Dim newVialContent As VialContent = New VialContent(key, newPosition)
    regionSpliter.Add(key, newVialContent)
    methodPositonList.Add(newPosition, newPosition.Key)
    Return newPosition
  End Function

  Public Function AddPositionWithVial(ByVal methodPositonList As Mdl.MDLMethodPositionList, ByVal positionVariable As Mdl.MDLMethodPositionVariable, ByVal key As String, ByVal vial As Vial) As Mdl.MDLMethodPosition
    Dim regionSpliter As Hashtable = GetRegionSplitter(positionVariable.RegionName)
    If regionSpliter.ContainsKey(key) Then
      Dim existingContent As VialContent = CType(regionSpliter(key), VialContent)
      ' Matching here is by vial identity, not by volume. The same vial pools the variable, and
      ' a different vial adds a split.
      Dim fittingPosition As Mdl.MDLMethodPosition = existingContent.FindPositionWithVial(vial)
      If fittingPosition Is Nothing Then
        ' nothing fits: add as splitted position
        fittingPosition = existingContent.AddAsSplittedVial(positionVariable)
        fittingPosition.Vial = vial
        ' The vial's Tag holds its position key, which links the vial back to the position.
        vial.Tag = fittingPosition.Key
        methodPositonList.Add(fittingPosition, fittingPosition.Key)
      Else
        fittingPosition.PoolPositionVariable(positionVariable)
      End If
      Return fittingPosition
    End If
    ' create new vial (implicit anyway because a vial "fixes" (so splits) a value)
    Dim newPosition As Mdl.MDLMethodPosition = New Mdl.MDLMethodPosition(key, positionVariable)
    newPosition.Vial = vial
    vial.Tag = newPosition.Key
    Dim newVialContent As VialContent = New VialContent(key, newPosition)
    regionSpliter.Add(key, newVialContent)
    methodPositonList.Add(newPosition, newPosition.Key)
    Return newPosition
  End Function

  Private Function GetRegionSplitter(ByVal regionName As String) As Hashtable
    If _regionSplitters.ContainsKey(regionName) Then
      Return CType(_regionSplitters(regionName), Hashtable)
    End If
    ' The inner table uses the default comparer, so content keys are case-sensitive even though
    ' region names are not.
    Dim regionSplitter As Hashtable = New Hashtable
    _regionSplitters.Add(regionName, regionSplitter)
    Return regionSplitter
  End Function

End Class
