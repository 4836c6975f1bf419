' Keeps field data grouped by command in two parallel lists: the command id at position i owns the
' ArrayList of fields at the same position. Both lists grow together, and only through Add and
' Concatenate. Lookups find a command by its first position in the id list and then scan or
' flatten its fields. The flattening methods build a new collection keyed by field Id on every
' call. Group ids, group names and command display names come from each field's
' DynamicDataDescriptor rather than being stored here.
Imports Solrato.MethodRun.Util

Public Class FieldDataContainer

#Region "Declarations"

    ''' <summary>
    ''' Kept in step with _fieldDataList by index. A repeated command id is kept, but IndexOf finds
    ''' only its first occurrence.
    ''' </summary>
    Private _orderedCommandIdList As New ArrayList
    Private _fieldDataList As New ArrayList

#End Region

#Region "Properties"

    Public ReadOnly Property Count As Integer
        Get
            Return Me._fieldDataList.Count
        End Get
    End Property

    Public ReadOnly Property OrderedCommandIdList() As ArrayList
        Get
            Return CType(Me._orderedCommandIdList.Clone(), ArrayList)
        End Get
    End Property

    ''' <summary>
    ''' The clone is shallow. Adding to the returned list leaves the container unchanged, but
    ''' changing one of its inner field lists changes the container's data.
    ''' </summary>
    Public ReadOnly Property OrderedFieldList() As ArrayList
        Get
            Return CType(Me._fieldDataList.Clone(), ArrayList)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal commandId As String, _
                                          ByVal fieldName As String) As FieldData

        Get
            Dim fieldDataList As ArrayList
            Dim fieldData As FieldData
            Dim index As Integer

            ' Returns Nothing when the command is unknown, or when none of its fields has a
            ' descriptor Name equal to fieldName. The name comparison is case-sensitive.
            index = Me._orderedCommandIdList.IndexOf(commandId)

            If index = -1 Then
                Item = Nothing
            Else
                fieldDataList = CType(Me._fieldDataList(index), ArrayList)
                For Each fieldData In fieldDataList
                    If fieldData.DynamicDataDescriptor.Name.Equals(fieldName) Then
                        Item = fieldData
                        Exit Property
                    End If
                Next
                Item = Nothing
            End If
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The list is stored by reference, not copied, so later changes the caller makes to it show
    ''' through this container.
    ''' </summary>
    Public Sub Add(ByVal commandId As String, ByVal fieldDataList As ArrayList)
        Me._orderedCommandIdList.Add(commandId)
        Me._fieldDataList.Add(fieldDataList)
    End Sub

    ''' <summary>
    ''' Appends the other container's pairs in order and shares its inner lists. A Nothing container
    ''' leaves this one unchanged.
    ''' </summary>
    Public Sub Concatenate(ByVal container As FieldDataContainer)
        Dim i As Integer
        If Not container Is Nothing Then
            For i = 0 To container._orderedCommandIdList.Count - 1
                Me._orderedCommandIdList.Add(container._orderedCommandIdList(i))
                Me._fieldDataList.Add(container._fieldDataList(i))
            Next
        End If
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Builds the whole flattened list on every call just to look up one Id, so its cost grows with
    ''' the total number of fields.
    ''' </summary>
    Public Function GetField(ByVal fieldId As String) As DataClassifierBase
        Dim fields As KeyValueList = CreateFieldList()
        Return CType(fields.ItemValue(fieldId), DataClassifierBase)
    End Function

    Public Function CreateFieldList() As KeyValueList

        Dim fields As New Util.KeyValueList
        Dim fieldList As ArrayList
        Dim i As Integer, j As Integer

        For i = 0 To Me._orderedCommandIdList.Count - 1

            fieldList = CType(Me._fieldDataList(i), ArrayList)

            For j = 0 To fieldList.Count - 1
                fields.Add(CType(fieldList(j), DataClassifierBase).Id, fieldList(j))
            Next

        Next

        Return fields

    End Function

    ''' <summary>
    ''' Flattens the fields the same way as CreateFieldList, but into a Hashtable. The order is not
    ''' kept, and Hashtable.Add throws ArgumentException if two fields share an Id.
    ''' </summary>
    Public Function CreateFieldHashTable() As System.Collections.Hashtable

        Dim fields As New System.Collections.Hashtable
        Dim fieldList As ArrayList
        Dim i As Integer, j As Integer

        For i = 0 To Me._orderedCommandIdList.Count - 1

            fieldList = CType(Me._fieldDataList(i), ArrayList)

            For j = 0 To fieldList.Count - 1
                fields.Add(CType(fieldList(j), DataClassifierBase).Id, fieldList(j))
            Next

        Next

        Return fields

    End Function

    ''' <summary>
    ''' The command id must already be in the container. Only the fields of its first occurrence are
    ''' listed.
    ''' </summary>
    Public Function CreateFieldList(ByVal commandId As String) As KeyValueList

        Dim fieldList As ArrayList
        Dim i As Integer
        Dim fields As New KeyValueList

        Dim index As Integer = Me._orderedCommandIdList.IndexOf(commandId)
        fieldList = CType(Me._fieldDataList(index), ArrayList)

        For i = 0 To fieldList.Count - 1
            fields.Add(CType(fieldList(i), DataClassifierBase).Id, fieldList(i))
        Next

        Return fields

    End Function

    Public Function CreateFieldList(ByVal commandId As String, ByVal dependsOn As String) As KeyValueList

        Dim fieldList As ArrayList
        Dim i As Integer
        Dim fields As New KeyValueList

        Dim index As Integer = Me._orderedCommandIdList.IndexOf(commandId)
        fieldList = CType(Me._fieldDataList(index), ArrayList)

        For i = 0 To fieldList.Count - 1
            ' String.Compare treats two Nothing values as equal but treats Nothing and an empty
            ' string as different. So passing Nothing selects the fields whose DependsOn is
            ' Nothing, not those whose DependsOn is empty.
            If String.Compare(dependsOn, CType(fieldList(i), DataClassifierBase).DynamicDataDescriptor.DependsOn) = 0 Then
                fields.Add(CType(fieldList(i), DataClassifierBase).Id, fieldList(i))
            End If
        Next

        Return fields

    End Function


    Public Function GetInternalGroupIdList() As ArrayList
        Return GetInternalGroupIdList(Me.CreateFieldList())
    End Function

    Public Function GetInternalGroupIdList(ByVal commandId As String) As ArrayList
        Return GetInternalGroupIdList(Me.CreateFieldList(commandId))
    End Function

    Private Shared Function GetInternalGroupIdList(ByVal fields As KeyValueList) As ArrayList

        Dim entry As DictionaryEntry
        Dim dc As DataClassifierBase
        Dim groupIdList As New ArrayList
        Dim groupId As Integer
        ' The SortedList is keyed by group id, so it keeps each id once and enumerates them in
        ' ascending order. For example, group ids 3, 1, 3, 2 give the result 1, 2, 3.
        Dim groupIdMap As New System.Collections.SortedList(fields.Count)

        For Each entry In fields
            dc = CType(entry.Value, DataClassifierBase)
            groupId = dc.DynamicDataDescriptor.GroupId
            If Not groupIdMap.Contains(groupId) Then
                groupIdMap.Add(groupId, groupId)
            End If
        Next

        For Each entry In groupIdMap
            groupIdList.Add(CInt(entry.Value))
        Next

        Return groupIdList

    End Function

    Public Function GetGroupName(ByVal commandId As String, ByVal groupId As Integer) As String

        Dim fields As KeyValueList
        Dim entry As DictionaryEntry
        Dim fd As FieldData

        fields = Me.CreateFieldList(commandId)

        For Each entry In fields
            ' Entries that are not FieldData are skipped. The first enumerated field of the
            ' command that has this group id supplies the name, and an empty string means no field
            ' matched.
            If TypeOf entry.Value Is FieldData Then
                fd = CType(entry.Value, FieldData)
                If fd.DynamicDataDescriptor.GroupId = groupId Then
                    Return fd.DynamicDataDescriptor.GroupName
                End If
            End If
        Next

        Return ""

    End Function

    Public Function GetCommandName(ByVal commandId As String) As String

        Dim fields As KeyValueList
        Dim entry As DictionaryEntry
        Dim fd As FieldData

        ' Searches every field, not only the command's own list, for one whose descriptor OwnerId
        ' equals commandId. A command that has no FieldData gives an empty string.
        fields = Me.CreateFieldList()

        For Each entry In fields
            If TypeOf (entry.Value) Is FieldData Then
                fd = CType(entry.Value, FieldData)
                If fd.DynamicDataDescriptor.OwnerId.Equals(commandId) Then
                    Return fd.OwnerUiText
                End If
            End If
        Next

        Return ""

    End Function

#End Region

End Class
