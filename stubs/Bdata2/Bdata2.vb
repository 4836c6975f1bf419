' Stands in for the native result-file engine Bdata2.dll ("BDE") that the parts declared as the
' module Bdata2: structured-storage files of sub-storages and streams (dStg*, dStm*), the reader of
' result files written in that storage (dRF*), curve objects (dCrv*) and dGetLastErr.
' The storage is kept in a file format of its own: a tree of named storages, each holding named
' text streams, written whole by dStgFileSave and read whole by dStgFileOpen/dRFOpen.
' Return codes keep the meaning the callers test: 0 success, -42 storage/stream/file not found,
' -46 not a storage file, -66 index past the end, -74 no such data, -37 x outside the curve.
Imports System.IO
Imports System.Globalization
Imports System.Runtime.InteropServices

Namespace Global

    Public Module Bdata2

        Private Const FILE_MAGIC As String = "Solrato BDE storage 1"
        Private Const E_HANDLE As Integer = -1
        Private Const E_NOTFOUND As Integer = -42
        Private Const E_FORMAT As Integer = -46
        Private Const E_ACCESS As Integer = -49
        Private Const E_FILENOTFOUND As Integer = -52
        Private Const E_IO As Integer = -54
        Private Const E_INDEX As Integer = -66
        Private Const E_NODATA As Integer = -74
        Private Const E_XRANGE As Integer = -37

        Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        ''' <summary>A storage: named text streams and named sub-storages, in the order written.</summary>
        Private Class Stg
            Public Name As String
            Public Streams As New Dictionary(Of String, String)
            Public Children As New List(Of Stg)

            Public Function Child(ByVal childName As String) As Stg
                For Each c As Stg In Children
                    If String.Equals(c.Name, childName, StringComparison.OrdinalIgnoreCase) Then Return c
                Next
                Return Nothing
            End Function

            Public Function Stream(ByVal streamName As String) As String
                Dim s As String = Nothing
                Streams.TryGetValue(streamName, s)
                Return s
            End Function
        End Class

        ''' <summary>An open storage; for a result file also its runs (windows) and curves.</summary>
        Private Class StgHandle
            Public Node As Stg
            Public Path As String
            Public Runs As List(Of Run)
            Public Curves As List(Of Stg)
        End Class

        Private Class Run
            Public CycleNumber As Integer
            Public WindowNumber As Integer
            Public Node As Stg
            Public CurveNumbers As New List(Of Integer)
        End Class

        Private Class Crv
            Public Name As String = ""
            Public X As New List(Of Double)
            Public Y As New List(Of Double)
            Public Even As Boolean
            Public XOffset As Double
            Public DeltaX As Double
        End Class

        Private ReadOnly _handles As New Dictionary(Of Integer, Object)
        Private _nextHandle As Integer = 1000
        Private _lastErr As Integer

        Private Function AddHandle(ByVal o As Object) As Integer
            SyncLock _handles
                _nextHandle += 1
                _handles(_nextHandle) = o
                Return _nextHandle
            End SyncLock
        End Function

        Private Function Fail(ByVal code As Integer) As Integer
            _lastErr = code
            Return code
        End Function

        Private Function GetStg(ByVal h As Integer) As StgHandle
            Dim o As Object = Nothing
            SyncLock _handles
                _handles.TryGetValue(h, o)
            End SyncLock
            Return TryCast(o, StgHandle)
        End Function

        Private Function GetCrv(ByVal h As Integer) As Crv
            Dim o As Object = Nothing
            SyncLock _handles
                _handles.TryGetValue(h, o)
            End SyncLock
            Return TryCast(o, Crv)
        End Function

        Private Sub Release(ByVal h As Integer)
            SyncLock _handles
                _handles.Remove(h)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Copies text into a caller's buffer the way the native engine filled fixed-length
        ''' strings: at most bufferLength characters, a terminating null when there is room, the
        ''' rest of the buffer kept. A zero length only asks for the size. Returns the text length
        ''' (size request) or the number of characters copied.
        ''' </summary>
        Private Function CopyOut(ByVal text As String, ByRef buffer As String, ByVal bufferLength As Integer) As Integer
            If bufferLength <= 0 Then Return text.Length
            If buffer Is Nothing Then buffer = ""
            Dim n As Integer = Math.Min(text.Length, bufferLength)
            Dim filled As String = text.Substring(0, n)
            If n < bufferLength Then filled &= ControlChars.NullChar
            If buffer.Length > filled.Length Then filled &= buffer.Substring(filled.Length)
            buffer = filled
            Return n
        End Function

#Region "File format"

        Private Sub WriteStg(ByVal w As BinaryWriter, ByVal s As Stg)
            w.Write(s.Name)
            w.Write(s.Streams.Count)
            For Each kv As KeyValuePair(Of String, String) In s.Streams
                w.Write(kv.Key)
                w.Write(kv.Value)
            Next
            w.Write(s.Children.Count)
            For Each c As Stg In s.Children
                WriteStg(w, c)
            Next
        End Sub

        Private Function ReadStg(ByVal r As BinaryReader) As Stg
            Dim s As New Stg With {.Name = r.ReadString()}
            For i As Integer = 1 To r.ReadInt32()
                Dim key As String = r.ReadString()
                s.Streams(key) = r.ReadString()
            Next
            For i As Integer = 1 To r.ReadInt32()
                s.Children.Add(ReadStg(r))
            Next
            Return s
        End Function

        ''' <summary>Reads a whole storage file; Nothing with the last error set on failure.</summary>
        Private Function LoadFile(ByVal fileName As String, ByVal notFoundCode As Integer) As Stg
            If Not File.Exists(fileName) Then
                Fail(notFoundCode)
                Return Nothing
            End If
            Try
                Using r As New BinaryReader(File.OpenRead(fileName), Text.Encoding.UTF8)
                    If r.ReadString() <> FILE_MAGIC Then
                        Fail(E_FORMAT)
                        Return Nothing
                    End If
                    Return ReadStg(r)
                End Using
            Catch ex As UnauthorizedAccessException
                Fail(E_ACCESS)
            Catch ex As EndOfStreamException
                Fail(E_FORMAT)
            Catch ex As IOException
                Fail(E_IO)
            End Try
            Return Nothing
        End Function

#End Region

#Region "Storage files (dStg*)"

        Public Function dStgFileCreate(ByVal fileName As String, ByVal mode As Integer) As Integer
            Return AddHandle(New StgHandle With {.Node = New Stg With {.Name = ""}, .Path = fileName})
        End Function

        Public Function dStgFileOpen(ByVal fileName As String, ByVal mode As Integer, ByVal flags As Integer) As Integer
            Dim root As Stg = LoadFile(fileName, E_FILENOTFOUND)
            If root Is Nothing Then Return 0
            Return AddHandle(New StgHandle With {.Node = root, .Path = fileName})
        End Function

        ''' <summary>Writes the whole storage to its file, or to fileName when one is given.</summary>
        Public Function dStgFileSave(ByVal storageFile As Integer, ByVal flags As Integer, ByVal fileName As String) As Integer
            Dim h As StgHandle = GetStg(storageFile)
            If h Is Nothing OrElse h.Path Is Nothing Then Return Fail(E_HANDLE)
            Dim target As String = If(String.IsNullOrEmpty(fileName), h.Path, fileName)
            Try
                Using w As New BinaryWriter(File.Create(target), Text.Encoding.UTF8)
                    w.Write(FILE_MAGIC)
                    WriteStg(w, h.Node)
                End Using
            Catch ex As UnauthorizedAccessException
                Return Fail(E_ACCESS)
            Catch ex As IOException
                Return Fail(E_IO)
            End Try
            Return 0
        End Function

        Public Function dStgFileClose(ByVal storageFile As Integer) As Integer
            If GetStg(storageFile) Is Nothing Then Return Fail(E_HANDLE)
            Release(storageFile)
            Return 0
        End Function

        Public Function dStgFileSetAppInfo(ByVal storageFile As Integer, ByVal applicationName As String, ByVal version As Integer) As Integer
            Return dStmSave(storageFile, ChrW(3) & "BIA application info", applicationName & vbLf & version.ToString(Inv), -1)
        End Function

        Public Function dStgFileSetCompability(ByVal storageFile As Integer, ByVal className As String, ByVal version As Integer) As Integer
            Return dStmSave(storageFile, ChrW(3) & "BIA compability info", className & vbLf & version.ToString(Inv), -1)
        End Function

        ''' <summary>
        ''' Opens a sub-storage. Mode 3 creates it, replacing one of that name; any other mode
        ''' opens an existing one and returns 0 with last error -42 when there is none.
        ''' </summary>
        Public Function dStgOpen(ByVal parentStorage As Integer, ByVal storageName As String, ByVal mode As Integer) As Integer
            Dim parent As StgHandle = GetStg(parentStorage)
            If parent Is Nothing Then
                Fail(E_HANDLE)
                Return 0
            End If
            Dim node As Stg = parent.Node.Child(storageName)
            If mode = 3 Then
                If node IsNot Nothing Then parent.Node.Children.Remove(node)
                node = New Stg With {.Name = storageName}
                parent.Node.Children.Add(node)
            ElseIf node Is Nothing Then
                Fail(E_NOTFOUND)
                Return 0
            End If
            Return AddHandle(New StgHandle With {.Node = node})
        End Function

        Public Function dStgClose(ByVal storage As Integer) As Integer
            If GetStg(storage) Is Nothing Then Return Fail(E_HANDLE)
            Release(storage)
            Return 0
        End Function

#End Region

#Region "Streams (dStm*)"

        ''' <summary>Stores the first dataLength characters of data (all of it for -1).</summary>
        Public Function dStmSave(ByVal storage As Integer, ByVal streamName As String, ByVal data As String, ByVal dataLength As Integer) As Integer
            Dim h As StgHandle = GetStg(storage)
            If h Is Nothing Then Return Fail(E_HANDLE)
            If data Is Nothing Then data = ""
            If dataLength >= 0 AndAlso dataLength < data.Length Then data = data.Substring(0, dataLength)
            h.Node.Streams(streamName) = data
            Return 0
        End Function

        Public Function dStmGetSize(ByVal storage As Integer, ByVal streamName As String, ByRef size As Integer) As Integer
            Dim h As StgHandle = GetStg(storage)
            If h Is Nothing Then Return Fail(E_HANDLE)
            Dim data As String = h.Node.Stream(streamName)
            If data Is Nothing Then Return Fail(E_NOTFOUND)
            size = data.Length
            Return 0
        End Function

        Public Function dStmLoad(ByVal storage As Integer, ByVal streamName As String, ByRef buffer As String, ByVal bufferLength As Integer, ByRef size As Integer) As Integer
            Dim h As StgHandle = GetStg(storage)
            If h Is Nothing Then Return Fail(E_HANDLE)
            Dim data As String = h.Node.Stream(streamName)
            If data Is Nothing Then Return Fail(E_NOTFOUND)
            size = CopyOut(data, buffer, bufferLength)
            Return 0
        End Function

        Public Function dGetLastErr() As Integer
            Return _lastErr
        End Function

#End Region

#Region "Result files (dRF*)"

        Private Function StorageNumber(ByVal name As String, ByVal prefix As String) As Integer
            Dim n As Integer
            If name.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) AndAlso Integer.TryParse(name.Substring(prefix.Length), NumberStyles.Integer, Inv, n) Then Return n
            Return Integer.MinValue
        End Function

        Private Function Numbered(ByVal parent As Stg, ByVal prefix As String) As List(Of KeyValuePair(Of Integer, Stg))
            Dim list As New List(Of KeyValuePair(Of Integer, Stg))
            For Each c As Stg In parent.Children
                Dim n As Integer = StorageNumber(c.Name, prefix)
                If n <> Integer.MinValue Then list.Add(New KeyValuePair(Of Integer, Stg)(n, c))
            Next
            list.Sort(Function(a, b) a.Key.CompareTo(b.Key))
            Return list
        End Function

        ''' <summary>
        ''' Opens a result file: the storage written by the control software, with "_Cycle n"
        ''' storages holding "_Window n" storages holding "_Curve n" storages. Runs are the windows
        ''' in cycle and window order; curves are numbered across the whole file.
        ''' </summary>
        Public Function dRFOpen(ByRef resultFile As Integer, ByVal fileName As String, ByVal mode As Integer) As Integer
            Dim root As Stg = LoadFile(fileName, E_NOTFOUND)
            If root Is Nothing Then Return _lastErr
            Dim h As New StgHandle With {.Node = root, .Path = fileName, .Runs = New List(Of Run), .Curves = New List(Of Stg)}
            For Each cycle As KeyValuePair(Of Integer, Stg) In Numbered(root, "_Cycle ")
                For Each window As KeyValuePair(Of Integer, Stg) In Numbered(cycle.Value, "_Window ")
                    Dim r As New Run With {.CycleNumber = cycle.Key, .WindowNumber = window.Key, .Node = window.Value}
                    For Each curve As KeyValuePair(Of Integer, Stg) In Numbered(window.Value, "_Curve ")
                        r.CurveNumbers.Add(h.Curves.Count)
                        h.Curves.Add(curve.Value)
                    Next
                    h.Runs.Add(r)
                Next
            Next
            resultFile = AddHandle(h)
            Return 0
        End Function

        Public Function dRFClose(ByVal resultFile As Integer) As Integer
            If GetStg(resultFile) Is Nothing Then Return Fail(E_HANDLE)
            Release(resultFile)
            Return 0
        End Function

        Private Function GetRF(ByVal h As Integer) As StgHandle
            Dim s As StgHandle = GetStg(h)
            If s Is Nothing OrElse s.Runs Is Nothing Then Return Nothing
            Return s
        End Function

        Private Function Lines(ByVal text As String) As String()
            Return text.Replace(vbCr, "").Split(ControlChars.Lf)
        End Function

        ''' <summary>"key=value" lines of a stream as a dictionary (keys without case).</summary>
        Private Function KeyValues(ByVal text As String) As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            If text Is Nothing Then Return d
            For Each line As String In Lines(text)
                Dim i As Integer = line.IndexOf("="c)
                If i > 0 AndAlso Not d.ContainsKey(line.Substring(0, i)) Then d.Add(line.Substring(0, i), line.Substring(i + 1))
            Next
            Return d
        End Function

        Public Function dRFFileGetCompability(ByVal resultFile As Integer, ByRef className As String, ByVal classNameLength As Integer, ByRef version As Integer) As Integer
            Dim h As StgHandle = GetRF(resultFile)
            If h Is Nothing Then Return Fail(E_HANDLE)
            Dim info As String = h.Node.Stream(ChrW(3) & "BIA compability info")
            If info Is Nothing Then Return Fail(E_NODATA)
            Dim parts() As String = Lines(info)
            version = If(parts.Length > 1, CInt(Val(parts(1))), 0)
            Return CopyOut(parts(0), className, classNameLength)
        End Function

        ''' <summary>Numeric information: 2 number of cycles, 7 number of runs, 10 chip block version (0 = no chip).</summary>
        Public Function dRFGetInfo(ByVal resultFile As Integer, ByVal item As Integer, ByRef value As Integer) As Integer
            Dim h As StgHandle = GetRF(resultFile)
            If h Is Nothing Then Return Fail(E_HANDLE)
            Select Case item
                Case 2
                    value = Numbered(h.Node, "_Cycle ").Count
                Case 7
                    value = h.Runs.Count
                Case 10
                    value = If(h.Node.Stream("Chip") Is Nothing, 0, 1)
                Case Else
                    Return Fail(E_NODATA)
            End Select
            Return 0
        End Function

        ''' <summary>
        ''' Text information: 2 application name, 3 application version, 8 file tags, 9 environment.
        ''' Items the file does not hold give -74.
        ''' </summary>
        Public Function dRFGetDesc(ByVal resultFile As Integer, ByVal item As Integer, ByRef buffer As String, ByVal bufferLength As Integer) As Integer
            Dim h As StgHandle = GetRF(resultFile)
            If h Is Nothing Then Return Fail(E_HANDLE)
            Dim text As String = Nothing
            Select Case item
                Case 2, 3
                    Dim info As String = h.Node.Stream(ChrW(3) & "BIA application info")
                    If info IsNot Nothing Then
                        Dim parts() As String = Lines(info)
                        If item = 2 Then
                            text = parts(0)
                        ElseIf parts.Length > 1 Then
                            Dim v As Integer = CInt(Val(parts(1)))
                            text = (v \ 65536).ToString(Inv) & "." & (v Mod 65536).ToString(Inv)
                        End If
                    End If
                Case 8
                    text = h.Node.Stream("FileTag")
                Case 9
                    text = h.Node.Stream("Environment")
            End Select
            If text Is Nothing Then Return Fail(E_NODATA)
            Return CopyOut(text, buffer, bufferLength)
        End Function

        Private Function GetRun(ByVal h As StgHandle, ByVal runIndex As Integer) As Run
            If h Is Nothing OrElse runIndex < 0 OrElse runIndex >= h.Runs.Count Then Return Nothing
            Return h.Runs(runIndex)
        End Function

        Public Function dRFGetRun(ByVal resultFile As Integer, ByVal runIndex As Integer, ByRef cycleNumber As Integer, ByRef windowNumber As Integer, ByRef caption As String, ByVal captionLength As Integer, ByRef title As String, ByVal titleLength As Integer) As Integer
            Dim r As Run = GetRun(GetRF(resultFile), runIndex)
            If r Is Nothing Then Return Fail(E_INDEX)
            Dim props As Dictionary(Of String, String) = KeyValues(r.Node.Stream("Properties"))
            cycleNumber = r.CycleNumber
            windowNumber = r.WindowNumber
            CopyOut(If(props.ContainsKey("Caption"), props("Caption"), ""), caption, captionLength)
            CopyOut(If(props.ContainsKey("Title"), props("Title"), ""), title, titleLength)
            Return 0
        End Function

        ''' <summary>Axis settings of a run from its "Axis&lt;id&gt;=label TAB min TAB max TAB tick" line; -1 marks an undefined value.</summary>
        Public Function dRFGetRunAxis(ByVal resultFile As Integer, ByVal runIndex As Integer, ByVal axisId As Integer, ByRef label As String, ByVal labelLength As Integer, ByRef min As Double, ByRef max As Double, ByRef tickSize As Double) As Integer
            Dim r As Run = GetRun(GetRF(resultFile), runIndex)
            If r Is Nothing Then Return Fail(E_INDEX)
            Dim props As Dictionary(Of String, String) = KeyValues(r.Node.Stream("Properties"))
            Dim key As String = "Axis" & axisId.ToString(Inv)
            If Not props.ContainsKey(key) Then Return Fail(E_NODATA)
            Dim parts() As String = props(key).Split(ControlChars.Tab)
            If parts.Length < 4 Then Return Fail(E_FORMAT)
            CopyOut(parts(0), label, labelLength)
            min = Double.Parse(parts(1), Inv)
            max = Double.Parse(parts(2), Inv)
            tickSize = Double.Parse(parts(3), Inv)
            Return 0
        End Function

        Public Function dRFGetRunCrv(ByVal resultFile As Integer, ByVal runIndex As Integer, ByVal curveIndex As Integer, ByRef curveNumber As Integer) As Integer
            Dim r As Run = GetRun(GetRF(resultFile), runIndex)
            If r Is Nothing OrElse curveIndex < 0 OrElse curveIndex >= r.CurveNumbers.Count Then Return Fail(E_INDEX)
            curveNumber = r.CurveNumbers(curveIndex)
            Return 0
        End Function

        ''' <summary>Opens the storage of a curve of a result file, for reading its streams.</summary>
        Public Function dRFGetCrvStg(ByVal resultFile As Integer, ByVal curveNumber As Integer) As Integer
            Dim h As StgHandle = GetRF(resultFile)
            If h Is Nothing OrElse curveNumber < 0 OrElse curveNumber >= h.Curves.Count Then
                Fail(E_INDEX)
                Return 0
            End If
            Return AddHandle(New StgHandle With {.Node = h.Curves(curveNumber)})
        End Function

        ''' <summary>Line index (0-based, after the header line) of a curve's stream, or Nothing.</summary>
        Private Function CurveLine(ByVal resultFile As Integer, ByVal curveNumber As Integer, ByVal streamName As String, ByVal index As Integer) As String
            Dim h As StgHandle = GetRF(resultFile)
            If h Is Nothing OrElse curveNumber < 0 OrElse curveNumber >= h.Curves.Count OrElse index < 0 Then Return Nothing
            Dim data As String = h.Curves(curveNumber).Stream(streamName)
            If data Is Nothing Then Return Nothing
            Dim rows As New List(Of String)
            For Each line As String In Lines(data)
                If line.Length > 0 Then rows.Add(line)
            Next
            If index + 1 >= rows.Count Then Return Nothing
            Return rows(index + 1)
        End Function

        Public Function dRFLoadKeyword(ByVal resultFile As Integer, ByVal curveNumber As Integer, ByVal keywordIndex As Integer, ByRef key As String, ByVal keyLength As Integer, ByRef value As String, ByVal valueLength As Integer) As Integer
            Dim line As String = CurveLine(resultFile, curveNumber, ChrW(3) & "Keywords", keywordIndex)
            If line Is Nothing Then Return Fail(E_INDEX)
            Dim i As Integer = line.IndexOf("="c)
            If i < 0 Then i = line.Length
            CopyOut(line.Substring(0, i), key, keyLength)
            CopyOut(If(i < line.Length, line.Substring(i + 1), ""), value, valueLength)
            Return 0
        End Function

        ''' <summary>Report point "name TAB time TAB window TAB type" of a curve.</summary>
        Public Function dRFLoadRPoint(ByVal resultFile As Integer, ByVal curveNumber As Integer, ByVal reportPointIndex As Integer, ByRef time As Double, ByRef window As Double, ByRef pointType As Integer, ByRef name As String, ByVal nameLength As Integer) As Integer
            Dim line As String = CurveLine(resultFile, curveNumber, ChrW(3) & "RPoints", reportPointIndex)
            If line Is Nothing Then Return Fail(E_INDEX)
            Dim parts() As String = line.Split(ControlChars.Tab)
            If parts.Length < 4 Then Return Fail(E_FORMAT)
            time = Double.Parse(parts(1), Inv)
            window = Double.Parse(parts(2), Inv)
            pointType = Integer.Parse(parts(3), Inv)
            CopyOut(parts(0), name, nameLength)
            Return 0
        End Function

        ''' <summary>The method: title from the Method storage's "Properties" (Name=), text from its "Method" stream.</summary>
        Public Function dRFLoadMeth(ByVal resultFile As Integer, ByRef title As String, ByVal titleLength As Integer, ByVal flags As Integer, ByRef method As String, ByVal methodLength As Integer) As Integer
            Dim h As StgHandle = GetRF(resultFile)
            If h Is Nothing Then Return Fail(E_HANDLE)
            Dim node As Stg = h.Node.Child("Method")
            If node Is Nothing OrElse node.Stream("Method") Is Nothing Then Return Fail(E_NOTFOUND)
            Dim props As Dictionary(Of String, String) = KeyValues(node.Stream("Properties"))
            CopyOut(If(props.ContainsKey("Name"), props("Name"), ""), title, titleLength)
            Return CopyOut(node.Stream("Method"), method, methodLength)
        End Function

        Public Function dRFLoadNotebook(ByVal resultFile As Integer, ByRef notebook As String, ByVal notebookLength As Integer) As Integer
            Dim h As StgHandle = GetRF(resultFile)
            If h Is Nothing Then Return Fail(E_HANDLE)
            Dim text As String = h.Node.Stream("Notebook")
            If text Is Nothing Then Return Fail(E_NOTFOUND)
            Return CopyOut(text, notebook, notebookLength)
        End Function

        ''' <summary>The n-th stream of the AppData storage: its name and (size of) its data.</summary>
        Public Function dRFLoadAppData(ByVal resultFile As Integer, ByVal appDataIndex As Integer, ByRef streamName As String, ByVal streamNameLength As Integer, ByRef data As String, ByVal dataLength As Integer) As Integer
            Dim h As StgHandle = GetRF(resultFile)
            If h Is Nothing Then Return Fail(E_HANDLE)
            Dim node As Stg = h.Node.Child("AppData")
            If node Is Nothing OrElse appDataIndex < 0 OrElse appDataIndex >= node.Streams.Count Then Return Fail(E_INDEX)
            Dim kv As KeyValuePair(Of String, String) = node.Streams.ElementAt(appDataIndex)
            CopyOut(kv.Key, streamName, streamNameLength)
            Return CopyOut(kv.Value, data, dataLength)
        End Function

        Private ReadOnly ChipKeys() As String = {"", "Name", "DisplayName", "Id", "LotNo", "FirstDockDate", "IFC", "IFCDesc", "NoFcs", "NoSpots", "LastModTime", "LastUseTime"}
        Private ReadOnly SpotKeys() As String = {"", "Ligand", "Level", "ImmobDate", "Comment", "ImmobFile"}

        Private Function ChipValue(ByVal resultFile As Integer, ByVal key As String, ByRef buffer As String, ByVal bufferLength As Integer) As Integer
            Dim h As StgHandle = GetRF(resultFile)
            If h Is Nothing Then Return Fail(E_HANDLE)
            Dim values As Dictionary(Of String, String) = KeyValues(h.Node.Stream("Chip"))
            If key Is Nothing OrElse Not values.ContainsKey(key) Then Return Fail(E_NODATA)
            Return CopyOut(values(key), buffer, bufferLength)
        End Function

        ''' <summary>Chip information of the "Chip" stream: 1 internal name, 2 name, 3 id, 4 lot, 5 first dock date, 6 IFC, 7 IFC description, 8 flow cells, 9 spots, 10 last modification, 11 last use.</summary>
        Public Function dRFGetChipData(ByVal resultFile As Integer, ByVal group As Integer, ByVal informationKey As Integer, ByRef buffer As String, ByVal bufferLength As Integer) As Integer
            If informationKey < 1 OrElse informationKey >= ChipKeys.Length Then Return Fail(E_NODATA)
            Return ChipValue(resultFile, ChipKeys(informationKey), buffer, bufferLength)
        End Function

        ''' <summary>
        ''' Spot information: 1 ligand, 2 level, 3 immobilization date, 4 comment, 5 immobilization
        ''' result file. An empty level or date is no data (-74).
        ''' </summary>
        Public Function dRFGetChipSpotData(ByVal resultFile As Integer, ByVal group As Integer, ByVal flowCell As Integer, ByVal spot As Integer, ByVal informationKey As Integer, ByRef buffer As String, ByVal bufferLength As Integer) As Integer
            If informationKey < 1 OrElse informationKey >= SpotKeys.Length Then Return Fail(E_NODATA)
            Dim result As Integer = ChipValue(resultFile, String.Format(Inv, "{0}{1},{2}", SpotKeys(informationKey), flowCell, spot), buffer, bufferLength)
            If result = 0 AndAlso (informationKey = 2 OrElse informationKey = 3) Then Return Fail(E_NODATA)
            Return result
        End Function

#End Region

#Region "Curves (dCrv*)"

        Public Function dCrvCreate() As Integer
            Return AddHandle(New Crv)
        End Function

        Public Function dCrvDestroy(ByVal curve As Integer) As Integer
            If GetCrv(curve) Is Nothing Then Return Fail(E_HANDLE)
            Release(curve)
            Return 0
        End Function

        ''' <summary>Makes the curve evenly spaced: point n lies at xOffset + n * deltaX.</summary>
        Public Function dCrvSetSampling(ByVal curve As Integer, ByVal xOffset As Double, ByVal deltaX As Double) As Integer
            Dim c As Crv = GetCrv(curve)
            If c Is Nothing Then Return Fail(E_HANDLE)
            c.Even = True
            c.XOffset = xOffset
            c.DeltaX = deltaX
            Return 0
        End Function

        Public Function dCrvSetName(ByVal curve As Integer, ByVal name As String) As Integer
            Dim c As Crv = GetCrv(curve)
            If c Is Nothing Then Return Fail(E_HANDLE)
            c.Name = If(name, "")
            Return 0
        End Function

        Public Function dCrvGetName(ByVal curve As Integer, ByRef name As String, ByVal nameLength As Integer) As Integer
            Dim c As Crv = GetCrv(curve)
            If c Is Nothing Then Return Fail(E_HANDLE)
            Return CopyOut(c.Name, name, nameLength)
        End Function

        ''' <summary>Replaces all points of the curve with the first count values of x and y.</summary>
        Public Function dCrvSetArrays(ByVal curve As Integer, ByVal x() As Double, ByVal y() As Double, ByVal count As Integer) As Integer
            Dim c As Crv = GetCrv(curve)
            If c Is Nothing Then Return Fail(E_HANDLE)
            c.X = New List(Of Double)(x.Take(count))
            c.Y = New List(Of Double)(y.Take(count))
            Return 0
        End Function

        ''' <summary>
        ''' Appends a data pack. Items are split on the first separator, an item's numbers on the
        ''' second: "y" or "y,quality" for an evenly spaced curve, "x,y" otherwise. Returns 0, or -1
        ''' (leaving the curve as it was) for a pack that does not parse.
        ''' </summary>
        Public Function dCrvParse(ByVal curve As Integer, ByVal data As String, ByVal separators As String) As Integer
            Dim c As Crv = GetCrv(curve)
            If c Is Nothing Then Return Fail(E_HANDLE)
            Dim itemSeparator As Char = If(separators.Length > 0, separators(0), " "c)
            Dim valueSeparator As Char = If(separators.Length > 1, separators(1), ","c)
            Dim xs As New List(Of Double), ys As New List(Of Double)
            For Each item As String In data.Split(New Char() {itemSeparator}, StringSplitOptions.RemoveEmptyEntries)
                Dim parts() As String = item.Split(valueSeparator)
                Dim a, b As Double
                If Not Double.TryParse(parts(0), NumberStyles.Float, Inv, a) Then Return Fail(-1)
                If c.Even Then
                    xs.Add(c.XOffset + (c.X.Count + xs.Count) * c.DeltaX)
                    ys.Add(a)
                Else
                    If parts.Length < 2 OrElse Not Double.TryParse(parts(1), NumberStyles.Float, Inv, b) Then Return Fail(-1)
                    xs.Add(a)
                    ys.Add(b)
                End If
            Next
            c.X.AddRange(xs)
            c.Y.AddRange(ys)
            Return 0
        End Function

        Public Function dCrvGetNoPts(ByVal curve As Integer) As Integer
            Dim c As Crv = GetCrv(curve)
            If c Is Nothing Then Return Fail(E_HANDLE)
            Return c.X.Count
        End Function

        ''' <summary>Point at index (-1 = the last point).</summary>
        Public Function dCrvGetPt(ByVal curve As Integer, ByVal index As Integer, ByRef x As Double, ByRef y As Double) As Integer
            Dim c As Crv = GetCrv(curve)
            If c Is Nothing Then Return Fail(E_HANDLE)
            If index = -1 Then index = c.X.Count - 1
            If index < 0 OrElse index >= c.X.Count Then Return Fail(E_INDEX)
            x = c.X(index)
            y = c.Y(index)
            Return 0
        End Function

        Public Function dCrvSGetLastPt(ByVal curve As Integer, ByRef numberOfPoints As Integer, ByRef x As Double, ByRef y As Double) As Integer
            Dim c As Crv = GetCrv(curve)
            If c Is Nothing Then Return Fail(E_HANDLE)
            numberOfPoints = c.X.Count
            Return dCrvGetPt(curve, -1, x, y)
        End Function

        ''' <summary>Linear interpolation of y at x; -37 when x lies outside the curve.</summary>
        Public Function dCrvInterpolateY(ByVal curve As Integer, ByVal x As Double, ByRef y As Double) As Integer
            Dim c As Crv = GetCrv(curve)
            If c Is Nothing Then Return Fail(E_HANDLE)
            If c.X.Count = 0 OrElse x < c.X(0) OrElse x > c.X(c.X.Count - 1) Then Return Fail(E_XRANGE)
            Dim i As Integer = c.X.BinarySearch(x)
            If i >= 0 Then
                y = c.Y(i)
            Else
                i = Not i
                Dim f As Double = (x - c.X(i - 1)) / (c.X(i) - c.X(i - 1))
                y = c.Y(i - 1) + f * (c.Y(i) - c.Y(i - 1))
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Hands out the points as native memory: xHandle and yHandle each address a slot holding
        ''' the pointer-sized address of an array of doubles (CoTaskMem).
        ''' </summary>
        Public Function dCrvGetArrays(ByVal curve As Integer, ByVal mode As Integer, ByVal start As Integer, ByVal xFrom As Double, ByVal xTo As Double, ByRef xHandle As IntPtr, ByRef yHandle As IntPtr, ByRef numberOfElements As Integer) As Integer
            Dim c As Crv = GetCrv(curve)
            If c Is Nothing Then Return Fail(E_HANDLE)
            xHandle = ToSlot(c.X.ToArray())
            yHandle = ToSlot(c.Y.ToArray())
            numberOfElements = c.X.Count
            Return 0
        End Function

        Private Function ToSlot(ByVal values() As Double) As IntPtr
            Dim data As IntPtr = Marshal.AllocCoTaskMem(Math.Max(1, values.Length) * 8)
            Marshal.Copy(values, 0, data, values.Length)
            Dim slot As IntPtr = Marshal.AllocCoTaskMem(IntPtr.Size)
            Marshal.WriteIntPtr(slot, data)
            Return slot
        End Function

#End Region

    End Module

End Namespace
