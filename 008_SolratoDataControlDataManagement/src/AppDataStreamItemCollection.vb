#Region "LIBRARIES"
Imports Solrato.XmlManagement
Imports Solrato.Data.DataManagementBase

#End Region

    ' <summary>represents a collection of stream items containing application specific data</summary>
Public Class AppDataStreamItemCollection : Inherits AppDataStreamItemCollectionBase

    Friend Sub New()
    End Sub

#Region "ADD"

    ' <summary>convenience method, provided for compatibility only</summary>
    Friend Overloads Sub Add(ByVal stream As AppDataStreamItem)
        MyBase.Add(stream)
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal streamName As String) As AppDataStreamItem
        Get
            Return CType(MyBase.Item(streamName), AppDataStreamItem)
        End Get
    End Property

    ' <summary>gets the Stream identified by <paramref name="stream"/></summary>
    ' <param name="stream">the streams ID</param>
    ' <value>Stream item</value>
    ' <remarks>
    '  Raises exception if the streamItem cannot be found
    ' </remarks>
    Default Public Overloads ReadOnly Property Item(ByVal stream As AppDataStreams) As AppDataStreamItem
        Get
            Return CType(MyBase.Item(stream), AppDataStreamItem)
        End Get
    End Property

#End Region


#Region "SAVE"

    ' <summary>saves the stream container into a stream container within the storage.</summary>
    ' <remarks>
    '  If the container has no streams, no container will be created.
    ' </remarks>
    Friend Function Save(ByVal storageHandle As Integer) As Integer

        ' An empty collection opens nothing, so no empty AppData storage is written.
        If _appDataStreams.Count = 0 Then
            Return 0
        End If

        Dim handle As Integer
        Dim ret As Integer
        ' A zero handle means the open failed, and dGetLastErr gives the reason.
        handle = dStgOpen(storageHandle, "AppData", 3)

        If handle = 0 Then
            Return dGetLastErr()
        End If

        ' Finally closes the storage on every exit, including the early return when a stream save
        ' fails.
        Try
            ' Every stored value must be an AppDataStreamItem, or the loop's cast fails.
            For Each appDataStream As AppDataStreamItem In _appDataStreams.Values

                ret = dStmSave(handle, appDataStream.Name, appDataStream.StreamData, appDataStream.StreamData.Length)

                ' A nonzero result stops the loop, and streams after the failing one are not
                ' written.
                If ret Then
                    Return ret
                End If
            Next
        Finally
            If handle Then
                dStgClose(handle)
            End If
        End Try

        Return 0
    End Function

#End Region

#Region "LOAD"

    ' <summary>opens all application data streams of a result block.</summary>
    ' <remarks>
    '  Reading stops when no further application data exists.
    ' </remarks>
    Friend Function Open(ByVal resultBlockHandle As Integer) As Integer

        Dim ret As Integer
        Dim appDataStream As AppDataStreamItem
        Dim appDataIndex As Integer
        appDataIndex = 0

        ' Indices are read from 0 upward. Each item is added before the next read, so after an
        ' error the collection keeps the items already read.
        While True
            appDataStream = New AppDataStreamItem()

            ret = appDataStream.Open(resultBlockHandle, appDataIndex)

            If ret = 0 Then
                Me.Add(appDataStream)
            ElseIf ret = -66 Then
                ' illegal subscript: no more application data
                Exit While
            Else
                ' Any result other than 0 or -66 aborts the load and is passed to the caller.
                Return ret
            End If
            appDataIndex = appDataIndex + 1
        End While

        Return 0
    End Function


#End Region


End Class
