' Keeps the list of vials selected in a RackTray and enforces the selection rules: only vials
' present in the tray and not locked may be added, and each vial appears at most once. The first
' selection is routed through the tray's SelectedVial property, while further vials are appended
' here and repainted with InvalidateVial. ResetSelection and RemoveVialsInRack are
' assembly-internal hooks that rebuild or prune the list.
Imports System.Collections

Public Class SelectedVials
    Implements Collections.IEnumerable

    ''' <summary>
    ''' Untyped list whose elements are cast to Vial on every read.
    ''' </summary>
    Private _vialArray As ArrayList
    Private _rackTray As RackTray

    Public ReadOnly Property Count() As Integer
        Get
            Return _vialArray.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As Vial
        Get
            Return CType(_vialArray(index), Vial)
        End Get
    End Property

    Friend Sub New(ByVal rackTray As RackTray)
        _vialArray = New ArrayList
        _rackTray = rackTray
    End Sub


    Public Sub Add(ByVal vial As Vial)
        'VC-33883 Verify vial is present
        If Not _rackTray.IsVialPresent(vial) Then
            Throw New RackTrayException(RackTrayExceptionType.VialNotPresentInRackTray)
        End If

        If vial.Locked Then
            Throw New RackTrayException(RackTrayExceptionType.CannotSelectLockedVial)
        End If

        ' An empty list means there is no primary vial yet, so the vial is handed to the tray's
        ' SelectedVial instead of being appended here. A vial that is already in the list is
        ' silently ignored.
        If _vialArray.Count = 0 Then
            _rackTray.SelectedVial = vial
        ElseIf (Not _vialArray.Contains(vial)) Then
            _vialArray.Add(vial)
            _rackTray.InvalidateVial(vial, VialAreaType.Selection, Nothing)
        End If
    End Sub

    Public Sub AddRange(ByVal vials As Vial())
        'VC-33883 Verify all vials are present
        For Each vial As Vial In vials
            If Not _rackTray.IsVialPresent(vial) Then
                Throw New RackTrayException(RackTrayExceptionType.VialNotPresentInRackTray)
            End If

            If vial.Locked Then
                Throw New RackTrayException(RackTrayExceptionType.CannotSelectLockedVial)
            End If
        Next

        For Each vial As Vial In vials
            If (Not _vialArray.Contains(vial)) Then
                ' Count is re-read on each pass, so only the first new vial into an empty list
                ' goes to SelectedVial. The rest are appended one by one and repainted.
                If _vialArray.Count = 0 Then
                    _rackTray.SelectedVial = vial
                Else
                    _vialArray.Add(vial)
                    _rackTray.InvalidateVial(vial, VialAreaType.Selection, Nothing)
                End If
            End If
        Next
    End Sub

    Public Sub Remove(ByVal vial As Vial)
        Try
            _vialArray.Remove(vial)
            ' If the vial is the tray's primary selection, the tray's SelectedVial is cleared
            ' instead of repainting only this vial. Any exception from these steps is rethrown as
            ' VialIsNotSelected, with the original kept as the inner exception.
            If vial Is _rackTray.SelectedVial Then
                _rackTray.SelectedVial = Nothing
            Else
                _rackTray.InvalidateVial(vial, VialAreaType.Selection, Nothing)
            End If
        Catch ex As Exception
            Throw New RackTrayException(RackTrayExceptionType.VialIsNotSelected, ex)
        End Try
    End Sub

    Public Function Contains(ByVal vial As Vial) As Boolean
        Return _vialArray.Contains(vial)
    End Function

    Public Sub Clear()
        ' Clearing goes entirely through the tray's SelectedVial; the list itself is not touched
        ' here.
        _rackTray.SelectedVial = Nothing
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _vialArray.GetEnumerator()
    End Function

    Friend Sub ResetSelection(ByVal primarySelectedVial As Vial)
        ' The old selection is repainted before the list is emptied, because after Clear the list
        ' no longer knows which vials to invalidate.
        If _vialArray.Count > 0 Then
            _rackTray.InvalidateVials(_vialArray, VialAreaType.Selection)
        End If

        _vialArray.Clear()

        ' A Nothing argument leaves the selection empty; otherwise the given vial becomes the only
        ' entry.
        If primarySelectedVial IsNot Nothing Then
            _vialArray.Add(primarySelectedVial)
        End If
    End Sub

    Friend Sub RemoveVialsInRack(ByVal rack As Rack)
        ' Iterates backwards so that removing an entry does not shift the entries still to be
        ' visited. No repaint is requested here.
        For index As Integer = _vialArray.Count - 1 To 0 Step -1
            Dim vial As Vial = CType(_vialArray(index), Vial)
            If vial.Rack Is rack Then
                _vialArray.Remove(vial)
            End If
        Next
    End Sub

End Class
