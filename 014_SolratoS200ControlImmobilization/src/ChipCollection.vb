' Builds the set of immobilizable chips by constructing a Chip from each .ChipType file in the
' system folder and then in the IFC options folder, keyed by chip name ignoring case. Chips whose
' file disables immobilization are left out, and a file that fails to load is reported and skipped
' while the others still load. Chips are added only by the constructor; the public members offer
' lookup by name or position, a count and enumeration.
Imports System.IO
Imports Solrato.S200.Control.ApplicationManagement
Imports Solrato.S200.Control.InstrumentManagement

Friend Class ChipCollection
    Implements IEnumerable

    Private _chips As New OrderedCollection(StringComparer.InvariantCultureIgnoreCase)
    Private _CHIP_FILE_EXTENSION As String = ".ChipType"

    Public Sub New()
        ' A directory-level failure, such as a missing folder, is shown to the user and ends
        ' loading. If the system folder fails, the IFC options folder is not read.
        Try
            Dim manager As InstrumentManager = InstrumentManager.Instance
            Call LoadChipsFromDirectory(manager.PathToSystem)
            Call LoadChipsFromDirectory(manager.PathToIFCOptions)
        Catch ex As Exception
            ControlSoftware.ShowExceptionMessage(ex)
        End Try
    End Sub

    Default Public ReadOnly Property Item(ByVal chipName As String) As Chip
        Get
            Return CType(_chips(chipName), Chip)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As Chip
        Get
            Return CType(_chips(index), Chip)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return _chips.Count
        End Get
    End Property

    Public ReadOnly Property Values() As Chip()
        Get
            Return CType(_chips.Values, Chip())
        End Get
    End Property

    Public ReadOnly Property Keys() As String()
        Get
            Return CType(_chips.Keys, String())
        End Get
    End Property

    Public Function ContainsChip(ByVal name As String) As Boolean
        Return _chips.ContainsKey(name)
    End Function

    Private Sub LoadChipsFromDirectory(ByVal folderName As String)
        ' Picks files by extension pattern only, in the order Directory.GetFiles returns them.
        Dim chipFiles As String() = Directory.GetFiles(folderName, "*" & _CHIP_FILE_EXTENSION)
        For Each chipFile As String In chipFiles
            Try
                Dim chip As New Chip(chipFile)
                ' A chip with CanBeImmobilized false is skipped without touching the collection.
                ' If an earlier folder already added a chip of that name, that earlier chip stays.
                If chip.CanBeImmobilized Then
                    'Found two ChipType files with the same name (but different spelling in the directory ChipType
                    'and one within the IFCOption folder => the latter (IFCOption) is used
                    _chips(chip.Name) = chip
                End If
            Catch ex As Exception
                ControlSoftware.ShowExceptionMessage(ex)
            End Try
        Next
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _chips.GetEnumerator()
    End Function

End Class
