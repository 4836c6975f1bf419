''' <summary>
''' Represents a list of versions of a published procedure.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class PublishedProcedureVersionItemCollection
    Implements IEnumerable


#Region " Fields "
    ''' <summary>
    ''' Versions in the order they were added. Add and UpdateItemStatus treat later entries as
    ''' newer.
    ''' </summary>
    Private _publishedProcedureVersions As New ArrayList
    ''' <summary>
    ''' The status each version had before the last Add changed them, so that Remove can undo
    ''' that Add.
    ''' </summary>
    Private _statusesBeforeLastAdd As New Hashtable

#End Region


#Region " Constructor "

    ''' <summary>
    ''' Creates an instance of the class.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New()
        'Do nothing in the moment
    End Sub

#End Region


    ''' <summary>
    ''' Adds new published procedure version to internal list.
    ''' </summary>
    ''' <param name="procedureVersion"></param>
    ''' <remarks></remarks>
    Friend Sub Add(ByVal procedureVersion As PublishedProcedureVersionItem)

        _statusesBeforeLastAdd.Clear()
        For Each version As PublishedProcedureVersionItem In _publishedProcedureVersions
            _statusesBeforeLastAdd(version) = version.Status
        Next

        'Always tell we have to update the status
        UpdateItemStatus()

        ' The UpdateItemStatus call above has already promoted any approved version now in
        ' effect, so the checks below see current statuses.
        If procedureVersion.Status = PublishedProcedureVersionStatus.Active Then

            ' A new active version, walking newest to oldest: pending approved versions are
            ' canceled until the previous active one is made inactive or an inactive one is
            ' reached.
            For index As Integer = _publishedProcedureVersions.Count - 1 To 0 Step -1
                Dim version As PublishedProcedureVersionItem = CType(_publishedProcedureVersions(index), PublishedProcedureVersionItem)

                Select Case version.Status
                    Case PublishedProcedureVersionStatus.Inactive
                        Exit For
                    Case PublishedProcedureVersionStatus.Active
                        version.SetStatus(PublishedProcedureVersionStatus.Inactive)
                        Exit For
                    Case PublishedProcedureVersionStatus.Approved
                        version.SetStatus(PublishedProcedureVersionStatus.Canceled)
                End Select

            Next

        ElseIf procedureVersion.Type = PublishedProcedureVersionType.Cancel Then

            ' A Cancel entry ends every version in the list: active ones become inactive and
            ' pending ones canceled.
            For Each version As PublishedProcedureVersionItem In _publishedProcedureVersions
                Select Case version.Status
                    Case PublishedProcedureVersionStatus.Active
                        version.SetStatus(PublishedProcedureVersionStatus.Inactive)
                    Case PublishedProcedureVersionStatus.Approved
                        version.SetStatus(PublishedProcedureVersionStatus.Canceled)
                End Select
            Next

        Else

            ' A new pending version cancels pending ones that take effect on or after its
            ' date, scanning back to the first active or inactive one. Example: pending on the
            ' 10th and the 3rd, new on the 5th: the 10th is canceled and the 3rd is kept.
            For index As Integer = _publishedProcedureVersions.Count - 1 To 0 Step -1
                Dim version As PublishedProcedureVersionItem = CType(_publishedProcedureVersions(index), PublishedProcedureVersionItem)
                Select Case version.Status
                    Case PublishedProcedureVersionStatus.Active, PublishedProcedureVersionStatus.Inactive
                        Exit For
                    Case PublishedProcedureVersionStatus.Approved
                        If version.EffectiveDate >= procedureVersion.EffectiveDate Then
                            version.SetStatus(PublishedProcedureVersionStatus.Canceled)
                        End If
                End Select

            Next
        End If


        ' Added only after the others are adjusted; the closing UpdateItemStatus promotes it
        ' if it is already in effect.
        _publishedProcedureVersions.Add(procedureVersion)

        'Always tell we have to update the status
        UpdateItemStatus()

    End Sub

    ''' <summary>
    ''' Gets a list of version in the published procedure.
    ''' </summary>
    ''' <param name="index">Index of the wanted version.</param>
    ''' <returns>Returns a <see cref="PublishedProcedureVersionItem"/> object.</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal index As Integer) As PublishedProcedureVersionItem
        Get
            Return CType(_publishedProcedureVersions.Item(index), PublishedProcedureVersionItem)
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of version in the collection.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Count() As Integer
        Get
            Return _publishedProcedureVersions.Count
        End Get
    End Property

    ''' <summary>
    ''' Takes the version last added out of the internal list again, as when saving the procedure
    ''' with it failed, and gives the other versions back the statuses they had before that Add.
    ''' </summary>
    Friend Sub Remove(ByVal procedureVersion As PublishedProcedureVersionItem)
        _publishedProcedureVersions.Remove(procedureVersion)
        For Each version As PublishedProcedureVersionItem In _statusesBeforeLastAdd.Keys
            version.SetStatus(CType(_statusesBeforeLastAdd(version), PublishedProcedureVersionStatus))
        Next
    End Sub

    ''' <summary>
    ''' Gets an enumerator for the versions in the collection.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _publishedProcedureVersions.GetEnumerator
    End Function

    ''' <summary>
    ''' Gets the VersionItem that has the status Active. Null (Nothing) if not found.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ActiveItem() As PublishedProcedureVersionItem
        Get
            ' Refreshed on every read, because an approved version becomes active when its
            ' date arrives without any other call.
            UpdateItemStatus()
            For Each version As PublishedProcedureVersionItem In _publishedProcedureVersions
                If version.Status = PublishedProcedureVersionStatus.Active Then
                    Return version
                End If
            Next

            Return Nothing
        End Get

    End Property

    Friend Sub UpdateItemStatus()

        'Approved status can never be set, it should be calculated when it is needed

        Dim currentDate As Date = Now.Date
        Dim actveItemPointer As PublishedProcedureVersionItem = Nothing

        ' Oldest to newest: each approved version now in effect becomes active, and the last
        ' active one seen before it becomes inactive. Example: active v1, approved v2
        ' effective yesterday and approved v3 effective tomorrow give v1 inactive, v2 active
        ' and v3 still approved.
        For Each version As PublishedProcedureVersionItem In _publishedProcedureVersions

            Select Case version.Status

                Case PublishedProcedureVersionStatus.Active
                    actveItemPointer = version

                Case PublishedProcedureVersionStatus.Approved
                    If version.EffectiveDate <= currentDate Then
                        If Not (actveItemPointer Is Nothing) Then
                            'set the status of the last active to inactive
                            actveItemPointer.SetStatus(PublishedProcedureVersionStatus.Inactive)
                        End If
                        actveItemPointer = version
                        version.SetStatus(PublishedProcedureVersionStatus.Active)
                    End If

            End Select

        Next

    End Sub

End Class
