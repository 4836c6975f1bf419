' Represents one chart window of a cycle: its window number, caption, title, four axes and its
' curves, loaded from and saved to result-file storage. OpenResultFile reads the run header first,
' then every axis, then the curves in order. It finishes with UpdateCurveTypes, which marks each
' curve as active, reference or reference-subtracted based on its name. SaveResultFile writes the
' window's own properties first, then each curve into its own numbered sub-storage.
Imports System
Imports System.Collections
Imports System.Text

Imports Solrato.Data.DataManagementBase


#Region " WindowItem class "

Public Class WindowItem
    Inherits WindowItemBase

#Region " Construction and destruction "

    ' CONSTRUCTION and DESTRUCTION -------------------------------------------------
    Friend Sub New(ByVal cycle As CycleItem, ByVal windowNumber As Integer, ByVal sensorgramCaption As String, ByVal windowTitle As String)
        ' Starts with no curves and with axes in the fixed order Bottom, Left, Right, Top.
        ' OpenResultFile loads the axes by looping over this array.
        MyBase.New(cycle, windowNumber, sensorgramCaption, windowTitle)
        _curveItems = New CurveItemCollection
        _axisArray = New AxisItem() {New AxisItem(Me, AxisItem.ChartAxisId.Bottom), _
            New AxisItem(Me, AxisItem.ChartAxisId.Left), _
            New AxisItem(Me, AxisItem.ChartAxisId.Right), _
            New AxisItem(Me, AxisItem.ChartAxisId.Top)}
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property Curves() As CurveItemCollection
        Get
            Return CType(_curveItems, CurveItemCollection)
        End Get
    End Property

    Public ReadOnly Property Cycle() As CycleItem
        Get
            Return CType(_cycle, CycleItem)
        End Get
    End Property

    Public ReadOnly Property AxisArray() As AxisItem()
        Get
            Return CType(_axisArray, AxisItem())
        End Get
    End Property

#End Region  ' Properties

#Region " Result file handling "

    ''' <summary>
    ''' Returns 0 on success or the first nonzero code from reading the run, listing or reading curves. Any
    ''' curves held before are replaced.
    ''' </summary>
    Friend Function OpenResultFile(ByVal resultBlockHandle As Integer, ByVal runIndex As Integer, ByVal keywordIndex As Hashtable) As Integer
        Dim err As Integer
        Dim i As Integer

        ' Caption and title start as buffers of 81 spaces, and their Len values are passed to
        ' dRFGetRun as buffer sizes. Convert2BasicString is then applied to the returned text.
        _sensorgramCaption = New String(CType(" ", Char), 81)
        _windowTitle = New String(CType(" ", Char), 81)
        Dim curve As CurveItem

        Dim curveIndex As Integer
        Dim unused As Integer
        Dim curveNumber As Integer

        i = Bdata2.dRFGetRun(resultBlockHandle, runIndex, unused, _windowNumber, _sensorgramCaption, Len(_sensorgramCaption), _windowTitle, Len(_windowTitle))
        If i <> 0 Then Return i
        _sensorgramCaption = Solrato.Data.DataManagementBase.Util.Convert2BasicString(_sensorgramCaption)
        _windowTitle = Solrato.Data.DataManagementBase.Util.Convert2BasicString(_windowTitle)

        Dim ax As AxisItem
        For Each ax In _axisArray
            ax.LoadFromResultFile(resultBlockHandle, runIndex)
        Next

        curveIndex = 0
        ' The collection is replaced before reading, so curves from an earlier open are dropped
        ' even if this read fails part way.
        _curveItems = New CurveItemCollection
        Do
            i = Bdata2.dRFGetRunCrv(resultBlockHandle, runIndex, curveIndex, curveNumber)
            ' A -66 from dRFGetRunCrv ends the list normally. Any other nonzero code aborts the
            ' open with that code.
            If i = -66 Then Exit Do
            If i <> 0 Then Return i
            curve = New CurveItem(Me)
            err = curve.OpenResultFile(resultBlockHandle, curveNumber, keywordIndex)
            ' A -42 or -66 from a curve also ends the loop without an error, and that curve is not
            ' added.
            If err = -42 Or err = -66 Then
                Exit Do
            ElseIf err <> 0 Then
                Return err
            Else
                CType(_curveItems, CurveItemCollection).Add(curve)
            End If
            curveIndex = curveIndex + 1
        Loop
        UpdateCurveTypes()
        Return 0
    End Function


    Friend Function SaveResultFile(ByVal storageHandle As Integer) As Integer
        Dim stmSaveResult As Integer
        Dim rawData As StringBuilder = New StringBuilder
        Dim curveCounter As Integer
        Dim crvStorageHandle As Integer
        Dim str As String = GetSaveStream()
        stmSaveResult = Bdata2.dStmSave(storageHandle, "Properties", str, str.Length)
        If stmSaveResult <> 0 Then
            Return stmSaveResult
        End If
        curveCounter = 1
        Dim curve As CurveItem

        For Each curve In _curveItems
            ' Curves go into sub-storages named _Curve 1, _Curve 2 and so on, in the collection's
            ' order. A zero handle means the open failed, and the last error code is returned.
            crvStorageHandle = Bdata2.dStgOpen(storageHandle, "_Curve " + CStr(curveCounter), 3)
            If crvStorageHandle = 0 Then
                Return Bdata2.dGetLastErr()
            End If
            stmSaveResult = curve.SaveResultFile(crvStorageHandle)
            ' The sub-storage is closed before the curve's result is checked, so it is released on
            ' failure too.
            Bdata2.dStgClose(crvStorageHandle)
            If stmSaveResult <> 0 Then
                Return stmSaveResult
            End If
            curveCounter = curveCounter + 1
        Next

        Return 0
    End Function


    Public Sub UpdateCurveTypes()
        Dim curve As CurveItem
        Dim refCurve As CurveItem

        ' Every curve is reset first, so the result depends only on the current curve names.
        For Each curve In _curveItems
            curve.SetCurveReferenceSubtractionType(CurveReferenceSubtractionType.Undefined)
        Next

        For Each curve In _curveItems
            If curve.ReferenceSubtractionType = CurveReferenceSubtractionType.Undefined Then
                ' A hyphen after the first character marks a curve as reference-subtracted, and
                ' the curve named by its ReferenceCurveName becomes Reference. A curve already set
                ' to Reference is skipped later, so it is not turned Active. A lookup that fails
                ' is ignored.
                If curve.CurveName.IndexOf("-") > 0 Then
                    curve.SetCurveReferenceSubtractionType(CurveReferenceSubtractionType.ReferenceSubtracted)
                    Try
                        refCurve = CType(_curveItems.Item(curve.ReferenceCurveName), CurveItem)
                        If Not refCurve Is Nothing Then refCurve.SetCurveReferenceSubtractionType(CurveReferenceSubtractionType.Reference)
                    Catch
                    End Try
                Else
                    curve.SetCurveReferenceSubtractionType(CurveReferenceSubtractionType.Active)
                End If
            End If
        Next
    End Sub

#End Region  ' Result file handling

End Class

#End Region
