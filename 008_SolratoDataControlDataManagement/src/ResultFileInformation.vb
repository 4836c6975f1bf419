Imports System.Text
Imports Solrato.Data.DataManagementBase

''' <summary>
''' ResultFileInformation class.
''' </summary>
''' <remarks>
''' </remarks>
Public Class ResultFileInformation
    Inherits ResultFileInformationItemBase

#Region " Public Method Area "

    ''' <summary>
    ''' Constructor of the ResultFileInformation.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' These fields must hold the derived types, because the FileTags and ChipInformation
        ' properties below read them with DirectCast.
        MyBase._fileTags = New FileTagItemCollection()
        MyBase._chipInformation = New ChipInformation()
    End Sub

#End Region

#Region " Package Level Method Area "

    ''' <summary>
    ''' Updates the result file where the information is stored.
    ''' </summary>
    ''' <param name="fileName">The result file to save the information in when calling Save().</param>
    ''' <remarks>
    ''' Package visibility.
    ''' </remarks>
    Friend Sub SetFileName(ByVal fileName As String)
        MyBase.SetFileName(fileName)
    End Sub

    Friend Sub SetChipInformation(ByVal chip As ChipInformation)
        MyBase.SetChipInformation(chip)
    End Sub

    Friend Sub SetNotebook(ByVal notebookText As String)
        _notebook = notebookText
    End Sub

#End Region

#Region " Public Method Area "
    ''' <summary>
    ''' Gets the file tags that are saved in the result file.
    ''' </summary>
    Public Shadows ReadOnly Property FileTags() As FileTagItemCollection
        Get
            Return DirectCast(MyBase.FileTags, FileTagItemCollection)
        End Get
    End Property

    ''' <summary>
    ''' Gets the sensor chip that are saved in the result file.
    ''' </summary>
    Public Shadows ReadOnly Property ChipInformation() As ChipInformation
        Get
            Return DirectCast(MyBase.ChipInformation, ChipInformation)
        End Get
    End Property
#End Region

#Region " Friend Method Area "

    ''' <summary>
    ''' Opens the information associated with this ResultFileInformation instance.
    ''' </summary>
    ''' <param name="resultBlockHandle">An identifier of the result file.</param>
    ''' <param name="resultFileName">The file name of the result file.</param>
    ''' <returns>
    ''' A value indicating if the load was successful or not. All negative values indates that
    ''' errors has occured. If an unknown error occures consult the Control documentation.
    ''' </returns>
    Friend Function OpenResultFileInformation(ByVal resultBlockHandle As Integer, ByVal resultFileName As String) As Integer
        SetFileName(resultFileName)
        'Notebook
        Dim dummy As String = Space(32)
        ' A length of 0 asks only for the notebook size. A positive result sizes the buffer
        ' for the second call, and -42 is treated as an empty notebook. Any other result
        ' leaves the notebook as it was.
        Dim info As Integer = dRFLoadNotebook(resultBlockHandle, dummy, 0)
        If info > 0 Then
            _notebook = Space(info)
            info = dRFLoadNotebook(resultBlockHandle, _notebook, Len(_notebook))
            ' A negative result from the second read gives an empty notebook.
            _notebook = If(info >= 0, Microsoft.VisualBasic.Left(_notebook, info), "")
        ElseIf info = -42 Then
            _notebook = ""
        End If
        'file tags
        _fileTags = New FileTagItemCollection()
        ' Tags are separated by line feeds, the same separator Save writes. A non-positive
        ' result leaves the tag collection empty.
        Dim list As String = Space(10000)
        info = dRFGetDesc(resultBlockHandle, 8, list, list.Length)
        If info > 0 Then
            Dim values() As String = Split(Left(list, info), vbLf)
            For Each value As String In values
                Dim item As FileTagItem = New FileTagItem(value)
                CType(_fileTags, FileTagItemCollection).Add(item)
            Next
        End If

        'Control software name
        dummy = Space(100)
        ' For each descriptor below, a non-positive result leaves the field as it was, and the
        ' failure is not reported.
        info = dRFGetDesc(resultBlockHandle, 2, dummy, Len(dummy))
        If info > 0 Then _controlSoftwareName = Microsoft.VisualBasic.Left(dummy, info)
        'Control software version
        dummy = Space(100)
        info = dRFGetDesc(resultBlockHandle, 3, dummy, Len(dummy))
        If info > 0 Then _controlSoftwareVersion = Microsoft.VisualBasic.Left(dummy, info)
        'Processing unit
        dummy = Space(100)
        info = dRFGetDesc(resultBlockHandle, 4, dummy, Len(dummy))
        If info > 0 Then _instrumentProcessingUnit = Microsoft.VisualBasic.Left(dummy, info)
        'Instrument ID
        dummy = Space(100)
        info = dRFGetDesc(resultBlockHandle, 5, dummy, Len(dummy))
        If info > 0 Then _instrumentId = Microsoft.VisualBasic.Left(dummy, info)
        'IFC
        dummy = Space(100)
        info = dRFGetDesc(resultBlockHandle, 6, dummy, Len(dummy))
        If info > 0 Then _instrumentIFC = Microsoft.VisualBasic.Left(dummy, info)
        'runDate
        dummy = Space(100)
        info = dRFGetDesc(resultBlockHandle, 7, dummy, Len(dummy))
        ' Val gives 0 for text that does not start with a number, and FromOADate accepts that
        ' value instead of failing.
        If info > 0 Then _runDate = Date.FromOADate(Val(Microsoft.VisualBasic.Left(dummy, info)))
        'number of cycles 
        info = dRFGetInfo(resultBlockHandle, 2, _numberOfCycles)
        ' -74 is treated as zero cycles. Any other nonzero code returns here, so the file type
        ' and chip information are not read, while the fields read above keep their new
        ' values.
        If info = -74 Then
            _numberOfCycles = 0
        ElseIf info <> 0 Then
            Return info
        End If
        'Method type
        dummy = Space(100)
        info = dRFGetDesc(resultBlockHandle, 1, dummy, Len(dummy))
        If info > 0 Then _fileType = Microsoft.VisualBasic.Left(dummy, info)
        'chip info
        _chipInformation = New ChipInformation()
        ' The chip information is replaced before reading. A failed read therefore leaves a
        ' fresh ChipInformation, not the earlier one.
        info = CType(_chipInformation, ChipInformation).OpenResultFile(resultBlockHandle)
        If info <> 0 Then Return info

        ' A nonzero return comes only from the cycle count or the chip read.
        Return 0
    End Function

    ''' <summary>
    ''' Updates the result file with the file tags, notebook and chip information.
    ''' </summary>
    ''' <param name="storageHandle">Storage handle used together with Framework STM functionality to store the data.</param>
    Friend Function Save(ByVal storageHandle As Integer) As Integer
        Dim info As Integer
        ' Tags are joined with line feeds and no trailing separator. The tag stream is written
        ' even when there are no tags, with length 0.
        Dim stringToSave As StringBuilder = New StringBuilder()
        For Each fileTag As FileTagItem In _fileTags
            If stringToSave.Length > 0 Then
                stringToSave.Append(vbLf)
            End If
            stringToSave.Append(fileTag.Value)
        Next

        Dim allFileTagsString As String = stringToSave.ToString()
        ' Parts are saved in the order tags, notebook, chip. The first nonzero code returns at
        ' once, and the remaining parts are not saved.
        info = dStmSave(storageHandle, STREAM_FILETAG, allFileTagsString, allFileTagsString.Length)
        If info <> 0 Then Return info

        ' An empty notebook is not written.
        If _notebook.Length > 0 Then
            info = dStmSave(storageHandle, STREAM_NOTEBOOK, _notebook, _notebook.Length)
            If info <> 0 Then Return info
        End If

        ' Chip information is saved only when it is present.
        If _chipInformation Is Nothing = False Then
            info = CType(_chipInformation, ChipInformation).SaveResultFile(storageHandle)
            If info <> 0 Then Return info
        End If

        Return 0
    End Function

#End Region

End Class
