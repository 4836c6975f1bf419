' Gathers memory figures for a process in two ways: from Windows performance counters, and by
' walking native heaps through the kernel32 heap functions. An instance builds its list of
' counters once in the constructor. It covers each given instance name, the global totals and the
' machine-wide Memory category, and reads fresh values each time ToString or Dump is called, so
' one snapshot object can be sampled many times. The shared heap methods need no instance. They
' walk the process heap, or each heap GetProcessHeaps reports, and either list every entry with
' running totals or group busy and uncommitted entries by size into HeapCounter tables. Each file
' writer is closed in a Finally block.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' This class provides a memory snapshot to understand where all the memory is used, focusing on managed memory
''' use. It also includes a few other details. A snapshot is instantiated and then .ToString() is used to get
''' to all details.
''' </summary>
Public Class MemorySnapshot

#Region "PerformanceCounters"
    ''' <summary>
    ''' Category and counter names are looked up by exact text in the Windows performance counter
    ''' registry, so they must match the installed names character for character.
    ''' </summary>
    Private Const _NET_CLR_Memory_CathegoryName As String = ".NET CLR Memory"
    Private Const _NET_CLR_Memory_GlobalName As String = "_Global_" ' Includes an instance for the total amount

    ''' <summary>
    ''' Each instance passed to the constructor gets one counter per name here, in this order, and
    ''' ToString and Dump list them in the same order.
    ''' </summary>
    Private Shared _NET_CLR_Memory_CounterNames() As String = New String() {"# Total committed Bytes", _
                                                                            "# Bytes in all Heaps", _
                                                                            "Gen 0 heap size", _
                                                                            "Gen 1 heap size", _
                                                                            "Gen 2 heap size", _
                                                                            "Large Object Heap size"}


    ''' <summary>
    ''' The Process category is read for the same instance names as the CLR memory category, so each
    ''' named process yields two consecutive groups of counters.
    ''' </summary>
    Private Const _Process_CathegoryName As String = "Process"
    Private Const _Process_GlobalName As String = "_Total" ' Includes an instance for the total amount

    Private Shared _Process_CounterNames() As String = New String() {"Handle Count", _
                                                                        "Private Bytes", _
                                                                        "Virtual Bytes", _
                                                                        "Working Set"}

    Private Const _Memory_CathegoryName As String = "Memory"

    ''' <summary>
    ''' These counters are created without an instance name because the Memory category is
    ''' machine-wide; they always come last in the list.
    ''' </summary>
    Private Shared _Memory_CounterNames() As String = New String() {"Committed Bytes", _
                                                                    "Available MBytes"}
#End Region

    ''' <summary>
    ''' Holds PerformanceCounter objects in creation order. ToString and Dump start a new
    ''' category/instance group whenever either value differs from the previous counter, so this
    ''' order decides the headings and column layout.
    ''' </summary>
    Private _performceCounterArray As New ArrayList
    ''' <summary>
    ''' Adds one counter per name for the given instance, or adds nothing when the instance cannot
    ''' be found even after shortening its name.
    ''' </summary>
    Private Sub SetupCountersForInstance(ByVal categoryName As String, ByVal counterNames As String(), ByVal instanceName As String)
        Dim performanceCounterCategory As New PerformanceCounterCategory(categoryName)

        If Not performanceCounterCategory.InstanceExists(instanceName) Then
            ' A missing name of 14 characters or fewer cannot be shortened, so it is skipped and
            ' no counters are added for it.
            If instanceName.Length <= 14 Then
                Exit Sub
            End If
            ' For example, a 20-character instance name that is not found is retried with only its
            ' first 14 characters; if that is also missing, nothing is added.
            instanceName = instanceName.Substring(0, 14) ' 14 looks like the maximum.
            If Not performanceCounterCategory.InstanceExists(instanceName) Then
                Exit Sub
            End If
        End If

        For Each counterName As String In counterNames
            ' The final True opens the counter read-only, which is all NextValue needs.
            Dim counter As New PerformanceCounter(categoryName, counterName, instanceName, True)
            counter.BeginInit()
            _performceCounterArray.Add(counter)
        Next
    End Sub
    ''' <summary>
    ''' The order of calls fixes the output layout: per-instance CLR and Process groups, then the
    ''' global groups, then the Memory group. An empty instanceList still yields the global and
    ''' Memory counters, when those instances exist.
    ''' </summary>
    Public Sub New(ByVal instanceList As String())
        For Each instanceName As String In instanceList
            SetupCountersForInstance(_NET_CLR_Memory_CathegoryName, _NET_CLR_Memory_CounterNames, instanceName)
            SetupCountersForInstance(_Process_CathegoryName, _Process_CounterNames, instanceName)
        Next

        ' Global totals are added after the named instances so that they follow them in the
        ' output.
        SetupCountersForInstance(_NET_CLR_Memory_CathegoryName, _NET_CLR_Memory_CounterNames, _NET_CLR_Memory_GlobalName)
        SetupCountersForInstance(_Process_CathegoryName, _Process_CounterNames, _Process_GlobalName)

        For Each counterName As String In _Memory_CounterNames
            Dim counter As New PerformanceCounter(_Memory_CathegoryName, counterName, True)
            counter.BeginInit()
            _performceCounterArray.Add(counter)
        Next
    End Sub


    ''' <summary>
    ''' Declared Overloads rather than Overrides, so this text is produced only when ToString is
    ''' called through a MemorySnapshot reference. Each call samples every counter again through
    ''' NextValue.
    ''' </summary>
    Public Overloads Function ToString() As String
        Dim buffer As New StringBuilder()
        Dim curCathegory As String = ""
        ' The first counter always differs from these start values in category, so a heading is
        ' written before the first value.
        Dim curInstance As String = Nothing
        For Each counter As PerformanceCounter In _performceCounterArray
            If curCathegory <> counter.CategoryName _
                OrElse curInstance <> counter.InstanceName Then
                curCathegory = counter.CategoryName
                curInstance = counter.InstanceName
                buffer.Append(curInstance)
                buffer.Append(" - ")
                buffer.Append(curCathegory)
                buffer.Append(ControlChars.CrLf)
            End If

            buffer.Append("   ")
            buffer.Append(counter.CounterName)
            buffer.Append("=")
            buffer.Append(counter.NextValue())
            buffer.Append(ControlChars.CrLf)
        Next

        Return buffer.ToString()
    End Function

    ''' <summary>
    ''' Appends one tab-separated row of current values to the file. A new file first gets two
    ''' header rows, so repeated calls with one file name build a table that has a single header.
    ''' </summary>
    Public Sub Dump(ByVal fileName As String)
        Dim buffer As New StringBuilder()
        ' The header is written only when the file does not exist yet. Two calls with a new file
        ' therefore give two header rows followed by two value rows.
        If Not File.Exists(fileName) Then
            Dim curCathegory As String = ""
            Dim curInstance As String = ""
            For Each counter As PerformanceCounter In _performceCounterArray
                If curCathegory <> counter.CategoryName _
                    OrElse curInstance <> counter.InstanceName Then
                    curInstance = counter.InstanceName
                    curCathegory = counter.CategoryName
                    ' The instance:category label appears only above the first counter of each
                    ' group, and the tab after every counter keeps the label over that group's
                    ' first column.
                    buffer.Append(curInstance)
                    buffer.Append(":")
                    buffer.Append(curCathegory)
                End If
                buffer.Append(ControlChars.Tab)
            Next
            buffer.Append(ControlChars.CrLf)
            For Each counter As PerformanceCounter In _performceCounterArray
                buffer.Append(counter.CounterName)
                buffer.Append(ControlChars.Tab)
            Next
            buffer.Append(ControlChars.CrLf)
        End If

        ' This value row has one cell per counter, in the same order as the header rows, so
        ' columns stay aligned across calls.
        For Each counter As PerformanceCounter In _performceCounterArray
            buffer.Append(counter.NextValue())
            buffer.Append(ControlChars.Tab)
        Next
        buffer.Append(ControlChars.CrLf)

        ' True opens the file for appending, so earlier rows are kept.
        Dim writer As New StreamWriter(fileName, True)
        Try
            writer.Write(buffer.ToString())
        Finally
            writer.Close()
        End Try
    End Sub

#Region "Heap snapshot"
#Region "Heap snapshot APIs"


    ''' <summary>
    ''' Passed ByRef to HeapWalk, so the field order and types must follow the native heap entry
    ''' layout. Moving or retyping a field shifts every later field the walk fills in.
    ''' </summary>
    Protected Structure PROCESS_HEAP_ENTRY
        ' Fields set for all blocks:
        ' region blocks and uncommitted ranges
        Friend lpData As IntPtr
        ''' <summary>
        ''' Size in bytes of the block or range; the summaries count it as the object size.
        ''' </summary>
        Friend cbData As Integer
        Friend cbOverhead As Byte
        Friend iRegionIndex As Byte
        ''' <summary>
        ''' Bit mask of the PROCESS_HEAP_* flags below; it tells busy blocks, regions and
        ''' uncommitted ranges apart.
        ''' </summary>
        Friend wFlags As Short
        ' More fields set if wFlags is PROCESS_HEAP_REGION.
        'dwCommittedSize looks like the "size of committed virtual memory associated with the region"
        'dwUnCommittedSize looks like the "size of uncommitted virtual memory associated with the region"
        Friend dwCommittedSize As UInteger
        Friend dwUnCommittedSize As UInteger
        Friend lpFirstBlock As IntPtr
        Friend lpLastBlock As IntPtr
    End Structure

    ''' <summary>
    ''' SetLastError:=True on these declarations lets Marshal.GetLastWin32Error report why HeapWalk
    ''' stopped.
    ''' </summary>
    <DllImport("kernel32", _
        CharSet:=CharSet.Ansi, _
        SetLastError:=True, _
        ExactSpelling:=True)> _
    Protected Shared Function GetProcessHeap() As IntPtr
    End Function

    <DllImport("kernel32", _
        CharSet:=CharSet.Ansi, _
        SetLastError:=True, _
        ExactSpelling:=True)> _
    Protected Shared Function GetProcessHeaps(ByVal NumberOfHeaps As Integer, ByVal ProcessHeaps() As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' HeapWalk begins at the start of the heap when lpData is zero and otherwise continues from
    ''' the entry passed in. Callers therefore create a new entry per heap and pass the same
    ''' variable back unchanged on each call.
    ''' </summary>
    <DllImport("kernel32", _
        CharSet:=CharSet.Ansi, _
        SetLastError:=True, _
        ExactSpelling:=True)> _
    Protected Shared Function HeapWalk(ByVal hHeap As IntPtr, ByRef lpEntry As PROCESS_HEAP_ENTRY) As Integer
    End Function

    <DllImport("kernel32", _
            CharSet:=CharSet.Ansi, _
            SetLastError:=True, _
            ExactSpelling:=True)> _
    Protected Shared Function HeapLock(ByVal hHeap As Integer) As Integer
    End Function

    <DllImport("kernel32", _
        CharSet:=CharSet.Ansi, _
        SetLastError:=True, _
        ExactSpelling:=True)> _
    Protected Shared Function HeapUnlock(ByVal hHeap As Integer) As Integer
    End Function

    <DllImport("kernel32", _
        CharSet:=CharSet.Ansi, _
        SetLastError:=True, _
        ExactSpelling:=True)> _
    Protected Shared Function GetLastError() As Integer
    End Function

    ''' <summary>
    ''' The error code HeapWalk leaves when it stops because no entries remain, as opposed to
    ''' stopping on a failure.
    ''' </summary>
    Public Const ERROR_NO_MORE_ITEMS As Integer = 259


    ' **********************************************************************
    ' The following constants were taken from winbase.h in MSDN
    ' **********************************************************************
    Protected Const PROCESS_HEAP_REGION As Short = 1
    ''' <summary>
    ''' These are single-bit flags tested against wFlags with And, so one entry can carry several of
    ''' them.
    ''' </summary>
    Protected Const PROCESS_HEAP_UNCOMMITTED_RANGE As Short = 2
    Protected Const PROCESS_HEAP_ENTRY_BUSY As Short = 4
    Protected Const PROCESS_HEAP_ENTRY_MOVEABLE As Short = 16
    Protected Const PROCESS_HEAP_ENTRY_DDESHARE As Short = 32
#End Region

#Region "Heap snapshot helper methods"
    ''' <summary>
    ''' Turns a wFlags value into readable text. An exact match returns one name; otherwise the
    ''' names of all set bits are joined. For example, 4 gives "BUSY", 5 gives "REGION | BUSY", and
    ''' 0 gives "UNKNOWN #0".
    ''' </summary>
    Private Shared Function HeapFlagsToString(ByVal flagsValue As Integer) As String

        ' The resulting string will be generated by "AND'ing" together
        ' string constants defined by the following two arrays
        Static flagStrings As String() = New String() {"REGION", "UNCOMMITTED", "BUSY", "MOVE", "DDE"}
        ' Static keeps both arrays across calls, and their indexes pair each value with its name,
        ' so both must be kept in the same order.
        Static flagValues As Integer() = New Integer() {PROCESS_HEAP_REGION, _
            PROCESS_HEAP_UNCOMMITTED_RANGE, PROCESS_HEAP_ENTRY_BUSY, _
            PROCESS_HEAP_ENTRY_MOVEABLE, PROCESS_HEAP_ENTRY_DDESHARE}

        ' Walk through each flag looking to see if it is on
        Dim result As New StringBuilder()
        Dim k As Integer
        For k = 0 To flagValues.GetUpperBound(0)
            ' The exact-match test returns at once, before any partly built result is used.
            If flagsValue = flagValues(k) Then
                Return flagStrings(k)
            ElseIf (flagsValue And flagValues(k)) = flagValues(k) Then
                ' Add the string to the result for this flagCurrent flag is on, append the name
                If result.Length > 0 Then
                    result.Append(" | ")
                End If
                result.Append(flagStrings(k))
            End If

        Next

        ' If no flags are on, then the heap is probably corrupt
        If result.Length = 0 Then
            result.Append("UNKNOWN #")
            result.Append(flagsValue)
        End If

        Return result.ToString()
    End Function


    ''' <summary>
    ''' Writes one tab-separated row per entry of the heap, then that heap's totals. It adds those
    ''' totals to the ByRef accumulators so the caller can sum over several heaps.
    ''' </summary>
    Private Shared Sub InternalDumpHeapDetails(ByVal heapHandle As IntPtr, _
                                            ByVal writer As StreamWriter, _
                                            ByRef accumulatedTotalSize As Long, _
                                            ByRef accumulatedObjects As Integer, _
                                            ByRef accumulatedUncommittedSize As Long, _
                                            ByRef accumulatedUncommittedObjects As Integer)

        ' A new zero-filled entry makes HeapWalk start at the first entry of this heap.
        Dim entry As New PROCESS_HEAP_ENTRY()
        Dim objects As Integer = 0
        Dim totalSize As Long = 0
        Dim uncommittedSize As Long = 0
        Dim uncommittedEntries As Integer = 0

        writer.Write("Index")
        writer.Write(ControlChars.Tab)
        writer.Write("Flags-value")
        writer.Write(ControlChars.Tab)
        writer.Write("Flags-Description")
        writer.Write(ControlChars.Tab)
        writer.Write("DataSize")
        writer.Write(ControlChars.Tab)
        writer.Write("CommittedSize")
        writer.Write(ControlChars.Tab)
        writer.Write("UnCommittedSize")
        writer.Write(ControlChars.CrLf)

        ' Not assigned, so it starts at zero for every heap, and each heap's rows are numbered
        ' from zero.
        Dim index As Integer

        While HeapWalk(heapHandle, entry)
            writer.Write(index)
            writer.Write(ControlChars.Tab)
            writer.Write(CInt(entry.wFlags))
            writer.Write(ControlChars.Tab)
            writer.Write(HeapFlagsToString(entry.wFlags))
            writer.Write(ControlChars.Tab)
            writer.Write(entry.cbData)
            ' Committed and uncommitted sizes are only written for region entries, so region rows
            ' have two more columns than other rows.
            If (entry.wFlags And PROCESS_HEAP_REGION) = PROCESS_HEAP_REGION _
                Then
                writer.Write(ControlChars.Tab)
                writer.Write(entry.dwCommittedSize)
                writer.Write(ControlChars.Tab)
                writer.Write(entry.dwUnCommittedSize)

            End If
            writer.Write(ControlChars.CrLf)
            index += 1

            ' Only busy blocks count as objects. For example, an entry with wFlags 4 and cbData 24
            ' adds 1 to objects and 24 to totalSize.
            If (entry.wFlags And PROCESS_HEAP_ENTRY_BUSY) = PROCESS_HEAP_ENTRY_BUSY Then
                totalSize += entry.cbData
                objects += 1
            End If
            ' Uncommitted ranges are totalled separately from busy blocks, using cbData as the
            ' range size.
            If (entry.wFlags And PROCESS_HEAP_UNCOMMITTED_RANGE) = PROCESS_HEAP_UNCOMMITTED_RANGE Then
                uncommittedSize += entry.cbData
                uncommittedEntries += 1
            End If
        End While

        ' Read straight after the loop ends, before any other call can change the thread's last
        ' error. Any value other than ERROR_NO_MORE_ITEMS is written as a failure line.
        Dim lastError As Integer = Marshal.GetLastWin32Error()
        If lastError <> ERROR_NO_MORE_ITEMS Then
            writer.Write("HeapWalk Failure, last error = ")
            writer.WriteLine(lastError)
        End If

        writer.Write("# Objects=")
        writer.WriteLine(objects)

        writer.Write("TotalSize=")
        writer.WriteLine(totalSize)

        writer.Write("# Uncommitted entries=")
        writer.WriteLine(uncommittedEntries)

        writer.Write("UncommittedSize=")
        writer.WriteLine(uncommittedSize)

        ' These are added, not assigned, so totals build up over all the heaps the caller walks
        ' with the same variables.
        accumulatedObjects += objects
        accumulatedTotalSize += totalSize

        accumulatedUncommittedObjects += uncommittedEntries
        accumulatedUncommittedSize += uncommittedSize
    End Sub

#End Region
#End Region

#Region "Public heap snapshot things"

    ''' <summary>
    ''' Writes a per-entry listing of the process heap, or of each heap GetProcessHeaps returns.
    ''' When append is False, an existing file is overwritten.
    ''' </summary>
    Public Shared Sub DumpHeapDetails(ByVal walkAllHeaps As Boolean, ByVal fileName As String, ByVal append As Boolean)
        ' New IntPtr(100) has upper bound 100, so it holds 101 heap handles.
        Dim heapArray As IntPtr() = New IntPtr(100) {}
        Dim writer As New StreamWriter(fileName, append)
        Try
            If walkAllHeaps Then
                writer.WriteLine("**Walk the process heap and all private heaps")
            Else
                writer.WriteLine("**Walk the process heap")
            End If
            Dim processHeap As IntPtr
            Dim accumulatedTotalSize As Long
            Dim accumulatedUncommittedSize As Long
            Dim accumulatedObjects As Integer
            Dim accumulatedUncommittedObjects As Integer
            If walkAllHeaps Then
                ' GetProcessHeaps fills the array with heap handles and returns the number of
                ' heaps. The loop below walks that many handles.
                Dim numberOfHeaps As Integer = GetProcessHeaps(heapArray.Length, heapArray)
                writer.Write("NumberOfHeaps=")
                writer.WriteLine(numberOfHeaps)
                processHeap = GetProcessHeap()
                Dim index As Integer = 0
                Do While index < numberOfHeaps
                    ' The process heap is labelled by comparing its handle with GetProcessHeap;
                    ' every other handle is numbered by its position in the array.
                    If (processHeap = heapArray(index)) Then
                        writer.WriteLine("Process Heap")
                    Else
                        writer.Write("Private heap #")
                        writer.WriteLine(index)
                    End If
                    InternalDumpHeapDetails(heapArray(index), writer, accumulatedTotalSize, accumulatedObjects, accumulatedUncommittedSize, accumulatedUncommittedObjects)
                    index += 1
                Loop
                ' Grand totals are written only when all heaps are walked. A single-heap walk
                ' shows just that heap's own totals.
                writer.Write(ControlChars.CrLf)
                writer.Write("#Objects in all heaps=")
                writer.WriteLine(accumulatedObjects)
                writer.Write("Size of all heaps=")
                writer.WriteLine(accumulatedTotalSize)
                writer.Write("#Uncommitted objects in all heaps=")
                writer.WriteLine(accumulatedUncommittedObjects)
                writer.Write("Total uncommitted size in all heaps=")
                writer.WriteLine(accumulatedUncommittedSize)
            Else
                processHeap = GetProcessHeap()

                InternalDumpHeapDetails(processHeap, writer, accumulatedTotalSize, accumulatedObjects, accumulatedUncommittedSize, accumulatedUncommittedObjects)

            End If
        Finally
            writer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Counts how many heap entries share one size; the summaries key their tables on that size.
    ''' </summary>
    Private Class HeapCounter
        Implements IComparable
        Public Count As Integer
        Public Size As Integer
        Public Sub New(ByVal count As Integer, ByVal size As Integer)
            Me.Count = count
            Me.Size = size
        End Sub

        Public ReadOnly Property TotalSize() As Long
            Get
                ' Both factors are widened to Long before multiplying. For example, 3 entries of
                ' 1,000,000,000 bytes give 3,000,000,000, which is more than Integer can hold.
                Return CLng(Me.Count) * CLng(Me.Size)
            End Get
        End Property

        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            Dim other As HeapCounter = CType(obj, HeapCounter)
            ' Compares by count only, so sorting a list of HeapCounter puts the sizes with the
            ' fewest entries first.
            Return Count - other.Count
        End Function
    End Class


    ''' <summary>
    ''' Counts busy entries by size into summary and uncommitted ranges by size into freeSummary.
    ''' For example, three busy 32-byte blocks leave summary(32).Count at 3. An entry with both
    ''' flags is counted in both tables.
    ''' </summary>
    Private Shared Sub InternalGroupInformationFromHeap(ByVal heapHandle As IntPtr, _
                                                    ByVal summary As Hashtable, _
                                                    ByVal freeSummary As Hashtable)
        Dim entry As New PROCESS_HEAP_ENTRY()
        While HeapWalk(heapHandle, entry)
            If (entry.wFlags And PROCESS_HEAP_ENTRY_BUSY) = PROCESS_HEAP_ENTRY_BUSY Then
                If summary.ContainsKey(entry.cbData) Then
                    CType(summary(entry.cbData), HeapCounter).Count += 1
                Else
                    summary.Add(entry.cbData, New HeapCounter(1, entry.cbData))
                End If
            End If
            If (entry.wFlags And PROCESS_HEAP_UNCOMMITTED_RANGE) = PROCESS_HEAP_UNCOMMITTED_RANGE Then
                If freeSummary.ContainsKey(entry.cbData) Then
                    CType(freeSummary(entry.cbData), HeapCounter).Count += 1
                Else
                    freeSummary.Add(entry.cbData, New HeapCounter(1, entry.cbData))
                End If

            End If
        End While
    End Sub

    ''' <summary>
    ''' Always replaces both ByRef tables with new ones, so callers can pass Nothing. When several
    ''' heaps are walked, their counts are merged into the same tables.
    ''' </summary>
    Private Shared Sub InternalGroupHeapInformation(ByVal walkAllHeaps As Boolean, _
                                                ByRef summary As Hashtable, _
                                                ByRef freeSummary As Hashtable)
        Dim heapArray As IntPtr() = New IntPtr(100) {}
        summary = New Hashtable()
        freeSummary = New Hashtable()
        If walkAllHeaps Then
            Dim numberOfHeaps As Integer = GetProcessHeaps(heapArray.Length, heapArray)
            Dim processHeap As IntPtr = GetProcessHeap()
            Dim index As Integer = 0
            Do While index < numberOfHeaps
                InternalGroupInformationFromHeap(heapArray(index), summary, freeSummary)
                index += 1
            Loop
        Else
            InternalGroupInformationFromHeap(GetProcessHeap(), summary, freeSummary)
        End If
    End Sub
    ''' <summary>
    ''' Writes one tab-separated row of size buckets: nine used-entry counts, an estimated used
    ''' total, nine free counts and an estimated free total. This lets rows from repeated calls in
    ''' one file be compared.
    ''' </summary>
    Public Shared Sub DumpHeapSummary(ByVal walkAllHeaps As Boolean, ByVal fileName As String, ByVal append As Boolean)
        Dim summary As Hashtable = Nothing
        Dim freeSummary As Hashtable = Nothing
        Dim totalSizeUsed As Long = 0
        Dim totalSizeFree As Long = 0
        Dim writeHeader As Boolean = False
        ' When appending, the header is written only if the file is new. When overwriting, it is
        ' always written.
        If append Then
            writeHeader = Not File.Exists(fileName)
        Else
            writeHeader = True
        End If
        Dim writer As New StreamWriter(fileName, append)
        Try
            ' The title line is written only when the file is overwritten, so appended files keep
            ' the header on their first line.
            If Not append Then
                If walkAllHeaps Then
                    writer.WriteLine("Walk the process heap and all private heaps")
                Else
                    writer.WriteLine("Walk the process heap")
                End If
            End If
            InternalGroupHeapInformation(walkAllHeaps, summary, freeSummary)

            Dim synthesizedSummary As New Hashtable()
            Dim synthesizedFreeSummary As New Hashtable()
            ' Upper bounds of the buckets, ascending. An entry goes into the first bucket whose
            ' bound is greater than its size.
            Dim sizesArray As Integer() = New Integer() {50, _
                                                         100, _
                                                         500, _
                                                         1000, _
                                                         5000, _
                                                         10000, _
                                                         100000, _
                                                         1000000, _
                                                         1342177279}

            Dim size As Integer
            Dim counter As HeapCounter
            For Each size In sizesArray
                counter = New HeapCounter(0, size)
                synthesizedSummary.Add(size, counter)
                counter = New HeapCounter(0, size)
                synthesizedFreeSummary.Add(size, counter)
            Next
            Dim currentSummary As HeapCounter
            Dim potentialSize As Integer
            For Each currentSummary In summary.Values
                For Each potentialSize In sizesArray
                    ' The test is strict, so a size equal to a bound moves to the next bucket.
                    ' Size 49 goes to 50, size 100 goes to 500, and a size at or above the last
                    ' bound goes into no bucket.
                    If currentSummary.Size < potentialSize Then
                        counter = synthesizedSummary(potentialSize)
                        counter.Count += currentSummary.Count
                        Exit For
                    End If
                Next
            Next

            For Each currentSummary In freeSummary.Values
                For Each potentialSize In sizesArray
                    If currentSummary.Size < potentialSize Then
                        counter = synthesizedFreeSummary(potentialSize)
                        counter.Count += currentSummary.Count
                        Exit For
                    End If
                Next
            Next
            If writeHeader Then
                Dim lastSize As Integer = 0
                ' Header labels pair each bound with the one before it, giving 0-50, 50-100 and so
                ' on up to the last bound.
                For Each potentialSize In sizesArray
                    writer.Write("Used #: ")
                    writer.Write(lastSize)
                    writer.Write("-")
                    writer.Write(potentialSize)
                    writer.Write(ControlChars.Tab)
                    lastSize = potentialSize
                Next
                writer.Write("TotalSize")
                writer.Write(ControlChars.Tab)
                lastSize = 0
                For Each potentialSize In sizesArray
                    writer.Write("Free #: ")
                    writer.Write(lastSize)
                    writer.Write("-")
                    writer.Write(potentialSize)
                    writer.Write(ControlChars.Tab)
                    lastSize = potentialSize
                Next
                writer.Write("UncommittedSize")
                writer.Write(ControlChars.CrLf)
            End If
            For Each potentialSize In sizesArray

                counter = synthesizedSummary(potentialSize)
                writer.Write(counter.Count)
                writer.Write(ControlChars.Tab)
                ' TotalSize multiplies the count by the bucket bound, not by the real sizes. For
                ' example, three entries in the 500 bucket add 1500, whatever their actual sizes.
                totalSizeUsed += counter.TotalSize
            Next
            writer.Write(totalSizeUsed)
            writer.Write(ControlChars.Tab)

            For Each potentialSize In sizesArray

                counter = synthesizedFreeSummary(potentialSize)
                writer.Write(counter.Count)
                writer.Write(ControlChars.Tab)
                totalSizeFree += counter.TotalSize
            Next
            writer.Write(totalSizeFree)
            writer.Write(ControlChars.CrLf)

        Finally
            writer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Lists the busy-block sizes seen at least minNumberOfObjects times, sorted by increasing
    ''' count. Only the used-block table is written.
    ''' </summary>
    Public Shared Sub DumpFrequentObjectSizesOnHeap( _
        ByVal walkAllHeaps As Boolean, _
        ByVal minNumberOfObjects As Integer, _
        ByVal fileName As String, _
        ByVal append As Boolean)
        Dim summary As Hashtable = Nothing
        Dim freeSummary As Hashtable = Nothing
        Dim writer As New StreamWriter(fileName, append)
        Try
            If Not append Then
                If walkAllHeaps Then
                    writer.WriteLine("Walk the process heap and all private heaps")
                Else
                    writer.WriteLine("Walk the process heap")
                End If
            End If
            InternalGroupHeapInformation(walkAllHeaps, summary, freeSummary)
            Dim counter As HeapCounter
            Dim sortedSummary As New ArrayList()
            For Each counter In summary.Values
                ' A minimum of zero or less keeps every size in the list.
                If counter.Count >= minNumberOfObjects Then
                    sortedSummary.Add(counter)
                End If
            Next
            writer.Write("Summary of # objects in different sizes (Objects are only listed if at least ")
            writer.Write(minNumberOfObjects)
            writer.WriteLine(" object with identical size are found)")
            writer.Write("ObjectSize")
            writer.Write(ControlChars.Tab)
            writer.WriteLine("#Objects")
            ' Uses HeapCounter.CompareTo, so the sizes are ordered by count, not by size.
            sortedSummary.Sort()
            For Each counter In sortedSummary

                writer.Write(counter.Size)
                writer.Write(ControlChars.Tab)
                writer.WriteLine(counter.Count)
            Next

        Finally
            writer.Close()
        End Try
    End Sub

#End Region

#Region "Exposed Heap Interrogation pocos"
    ''' <summary>
    ''' This is the summary information about one temporary heap.
    ''' </summary>
    Public Class HeapInfo
        Public Sub New(ByVal heapHandle As Integer)

        End Sub
    End Class

    ''' <summary>
    ''' Bit flags meant to be combined with Or. All is 1 Or 2 Or 4 Or 8, which gives 15.
    ''' </summary>
    <Flags()> _
    Public Enum HeapWalkingFlags
        ''' <summary>
        ''' Also output details for each object on the heap
        ''' </summary>
        Details = 1

        ''' <summary>
        ''' Output the summary of different object sizes on the heap
        ''' </summary>
        GroupedOnSizeSummary = 2

        ''' <summary>
        ''' Output the summary of different object sizes on the heap
        ''' </summary>
        ReplicateSummary = 4
        ''' <summary>
        ''' Output list of other sizes of object occurring more than 
        ''' </summary>
        SizeSummary = 8

        ''' <summary>
        ''' combines all the different ways to interrogate the heap
        ''' </summary>
        All = Details _
                Or GroupedOnSizeSummary _
                Or ReplicateSummary _
                Or SizeSummary
    End Enum
#End Region

End Class
