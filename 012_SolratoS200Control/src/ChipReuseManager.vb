Imports System.Collections.Generic
Imports System.IO
Imports System.Xml
Imports Solrato.Data.ControlDataManagement

Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement
Imports Solrato.Data.DataManagementBase

Public NotInheritable Class ChipReuseManager

#Region "Constant / ReadOnly Members"

    Private Const LIST_MAXLENGTH As Integer = 30
    ''' <summary>
    ''' Both paths are built on first use of this class; if InstrumentManager.Instance fails there,
    ''' every member fails with a TypeInitializationException.
    ''' </summary>
    Private Shared ReadOnly USEDINSYSTEM_FILE As String = Path.Combine(InstrumentManager.Instance.PathToApplicationData, "UsedInSystem.ChipReuse")
    Private Shared ReadOnly FROMRESULTFILE_FILE As String = Path.Combine(InstrumentManager.Instance.PathToApplicationData, "FromResultFile.ChipReuse")
#End Region

#Region "Constructors"

    Private Sub New()

        'Nicht erzeugen, da static!

    End Sub

#End Region

#Region "Methods"
    ''' <summary>
    ''' Lade die Lists aus den Dateien. Geht nach Inhalt der Daten, unabhängig von ChipReuseType
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetChipReuseList() As List(Of ChipReuse)
        GetChipReuseList = New List(Of ChipReuse)
        ' Result-file entries come first, then instrument entries; duplicates across the two files
        ' are kept here.
        LoadChipsFromFile(ChipReuseType.FromResultFile, GetChipReuseList)
        LoadChipsFromFile(ChipReuseType.UsedInSystem, GetChipReuseList)
    End Function
    ''' <summary>
    ''' Lade die Lists aus den Dateien. Die gespeicherten Daten sind unabhängig, jedoch wird hier nach Typ gefiltert
    ''' </summary>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetChipReuseList(ByVal type As ChipReuseType) As List(Of ChipReuse)
        GetChipReuseList = New List(Of ChipReuse)
        LoadChipsFromFile(type, GetChipReuseList)
    End Function
    ''' <summary>
    ''' Füge einen Chip zur Liste hinzu
    ''' Bemerkung: Falls schon ein Chip mit gleicher ChipId aber älterem letzten Modifikationsdatum existiert, wird dieser entfernt
    ''' </summary>
    ''' <param name="type"></param>
    ''' <param name="chip"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddChipForReuse(ByVal type As ChipReuseType, ByVal chip As ChipInformation)

        Dim newChipReuse As New ChipReuse(type, chip)


        Dim useList As List(Of ChipReuse)
        ' Both lists are loaded because the cross-list cleanup below can remove entries from
        ' either one.
        Dim inSystemlist As List(Of ChipReuse) = GetChipReuseList(ChipReuseType.UsedInSystem)
        Dim fromResult As List(Of ChipReuse) = GetChipReuseList(ChipReuseType.FromResultFile)
        ' Precondition: ChipID MUSS vorhanden sein!!!!!             
        ' ausserdem soll kein maintenanceChip aufgenommen werden.
        If Not chip.ChipId Is Nothing AndAlso Not chip.ChipId.Length = 0 Then
            If Not ApplicationManager.PossibleChips.IsMantanenceChip(chip) Then
                ' Liste fuer diesen Chip herausfinden
                If type = ChipReuseType.FromResultFile Then
                    useList = fromResult
                Else
                    useList = inSystemlist
                End If

                ' Einordnen...
                AddToListWithoutDuplicates(newChipReuse, useList)
                ' An entry with the same ChipId, ignoring case, in the other list is removed if
                ' older, so the new entry can evict its counterpart there.
                RemoveDuplicatesInbetweenLists(inSystemlist, fromResult)

                ' & Speichern
                SaveList(ChipReuseType.UsedInSystem, inSystemlist)
                ' Both files are rewritten even when only one list changed, since the cleanup may
                ' touch either.
                SaveList(ChipReuseType.FromResultFile, fromResult)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Speichere Liste vom angegebenen Typ
    ''' </summary>
    ''' <param name="type"></param>
    ''' <param name="list"></param>
    ''' <remarks></remarks>
    Private Shared Sub SaveList(ByVal type As ChipReuseType, ByVal list As List(Of ChipReuse))

        ' Any type other than FromResultFile maps to the UsedInSystem file.
        Dim filename As String = CType(IIf(type = ChipReuseType.FromResultFile, FROMRESULTFILE_FILE, USEDINSYSTEM_FILE), String)
        Dim xmlDoc As New XmlDocument
        'Anzahl Eintraege auf MAXLISTLENGTH begrenzen:
        Do While list.Count > LIST_MAXLENGTH
            ' Newest entries sit at index 0, so trimming from the end drops the oldest; 32 entries
            ' become 30. The caller's list is trimmed too.
            list.RemoveAt(list.Count - 1)
        Loop
        Dim listSection As New XmlManagement.XmlSection("<ChipReuseList></ChipReuseList>")
        For Each cr As ChipReuse In list
            ' Only entries of the given type are written; the rest are skipped.
            If cr.ReuseType = type Then
                Dim chipSection As New XmlManagement.XmlSection("<Chip></Chip>")
                cr.Save(chipSection)
                listSection.AddChildSection(chipSection)
            End If
        Next
        ' And save all!...
        xmlDoc.LoadXml(listSection.ToXml())
        'add encoding definition
        xmlDoc.InsertBefore(xmlDoc.CreateXmlDeclaration("1.0", "iso8859-1", String.Empty), xmlDoc.FirstChild)
        ' Replaces the whole file.
        xmlDoc.Save(filename)

    End Sub
    ''' <summary>
    ''' Lade Liste vom angegebenen Typ
    ''' </summary>
    ''' <param name="type"></param>
    ''' <param name="list"></param>
    ''' <remarks></remarks>
    Private Shared Sub LoadChipsFromFile(ByVal type As ChipReuseType, ByVal list As List(Of ChipReuse))

        Dim filename As String = CType(IIf(type = ChipReuseType.FromResultFile, FROMRESULTFILE_FILE, USEDINSYSTEM_FILE), String)
        ' A missing file leaves the list unchanged and raises no error.
        If File.Exists(filename) Then
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(filename)
            ' Matches Chip elements at any depth, not only direct children of the root.
            Dim nodeList As XmlNodeList = xmlDoc.SelectNodes("descendant::Chip")
            For Each cnode As XmlNode In nodeList
                Dim cr As New ChipReuse(type, cnode)
                list.Add(cr)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Fuege den Chip in die Liste ein sorge aber dafür, dass nur ein Chip pro ChipID in der Liste ist.
    ''' Alle evtl. vorhandene Duplicates werden entfernt.
    ''' </summary>
    ''' <param name="newChip">Neuer Chip der eingefügt werden soll</param>
    ''' <param name="list">Liste, in die eingefügt wird</param>
    ''' <remarks></remarks>
    Private Shared Sub AddToListWithoutDuplicates(ByVal newChip As ChipReuse, ByVal list As List(Of ChipReuse))

        Dim isOutdated As Boolean

        RemoveDuplicates(newChip, list, isOutdated)

        ' wenn Chip aus Liste aktuell, dann einfuegen
        If Not isOutdated Then
            ' Inserting at index 0 keeps the newest first, which the trim in SaveList relies on.
            list.Insert(0, newChip)
        End If
    End Sub
    ''' <summary>
    ''' Entferne alle Einträge mit gleicher ChipID aus der Liste
    ''' </summary>
    ''' <param name="newChip"></param>
    ''' <param name="list"></param>
    ''' <param name="newChipIsOutdated"></param>
    ''' <remarks></remarks>
    Private Shared Sub RemoveDuplicates(ByVal newChip As ChipReuse, ByVal list As List(Of ChipReuse), ByRef newChipIsOutdated As Boolean)

        Dim blist As New ArrayList()
        newChipIsOutdated = False
        For Each entry As ChipReuse In list
            ' Within one list ChipIds must match exactly, including case.
            If newChip.Chip.ChipId.Equals(entry.Chip.ChipId) Then
                ' Equal dates do not count as outdated: the stored entry is removed and the new
                ' one replaces it.
                If newChip.Chip.LastModificationDate < entry.Chip.LastModificationDate Then
                    ' An outdated chip is not inserted, but older entries with the same ChipId are
                    ' still removed.
                    newChipIsOutdated = True
                Else
                    blist.Add(entry)
                End If
            End If
        Next

        ' nun zu entfernende chips aus list entfernen
        For Each chiprem As ChipReuse In blist
            ' Removal is deferred because changing a List during For Each throws
            ' InvalidOperationException.
            list.Remove(chiprem)
        Next
    End Sub
    ''' <summary>
    ''' entferne alle verdoppelten Einträge aus beiden listen
    ''' </summary>
    ''' <param name="inInstrumentList"></param>
    ''' <param name="inResultList"></param>
    ''' <remarks>
    ''' Doppelte Einträge sind Items mit gleicher ChipID; der ältere Eintrag wird entfernt.
    ''' </remarks>
    Private Shared Sub RemoveDuplicatesInbetweenLists(ByVal inInstrumentList As List(Of ChipReuse), ByVal inResultList As List(Of ChipReuse))

        Dim bListInstrument As New ArrayList()
        Dim bListChip As New ArrayList()

        For Each instrumentChip As ChipReuse In inInstrumentList
            For Each resultChip As ChipReuse In inResultList

                ' Across lists ChipIds are compared ignoring case.
                If String.Compare(instrumentChip.Chip.ChipId, resultChip.Chip.ChipId, True) = 0 Then
                    ' On equal dates the instrument entry is removed and the result-file entry
                    ' kept.
                    If instrumentChip.Chip.LastModificationDate > (resultChip.Chip.LastModificationDate) Then
                        bListChip.Add(resultChip)
                    Else
                        bListInstrument.Add(instrumentChip)
                    End If
                End If
            Next
        Next

        ' Duplikate entfernen
        For Each ircrem As ChipReuse In bListInstrument
            ' Removed only after both loops, since changing a list during For Each throws.
            inInstrumentList.Remove(ircrem)
        Next
        For Each ircrem As ChipReuse In bListChip
            inResultList.Remove(ircrem)
        Next

    End Sub
#End Region

End Class
