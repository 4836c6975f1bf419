' Wraps one application-data stream of a result block. Open reads the stream's definition name and
' text through dRFLoadAppData. SetStreamData replaces the text directly.
#Region "LIBRARIES"
Imports Solrato.XmlManagement
Imports Solrato.Data.DataManagementBase

#End Region

    ' <summary>represents a stream item containing application specific data</summary>
Public Class AppDataStreamItem : Inherits AppDataStreamItemBase

#Region "NEW"

    ' <summary>constructor</summary>
    Public Sub New()
        MyBase.New("")
    End Sub
    Public Sub New(ByVal streamName As String)
        MyBase.New(streamName)
    End Sub

#End Region

    Friend Sub SetStreamData(ByVal value As String)
        _stream = value
    End Sub
#Region "OPEN"

    ' <summary>opens a request from a result file</summary>
    Friend Function Open(ByVal resultBlockHandle As Integer, ByVal appDataIndex As Integer) As Integer

        ' read application datas into stream
        '
        Dim defName As String = Space(128)
        Dim streamName As String = ""
        ' The first call passes a zero-length stream buffer, so the stream size comes back as the
        ' return value. A negative value means there is no data at this index, and the caller
        ' stops on it.
        Dim nRet As Integer = dRFLoadAppData(resultBlockHandle, appDataIndex, defName, defName.Length, streamName, 0)

        If nRet < 0 Then
            ' no application datas
            '
            Return nRet
        End If
        ' One extra character is allocated beyond the reported count. For example, a count of 10
        ' gives an 11-character buffer, and the Substring below keeps only the first 10.
        streamName = Space(nRet + 1)
        nRet = dRFLoadAppData(resultBlockHandle, appDataIndex, defName, defName.Length, streamName, streamName.Length)
        If nRet < 0 Then
            Return nRet
        End If
        _name = Util.Convert2BasicString(defName)
        _stream = streamName.Substring(0, nRet)
        Return 0

    End Function

#End Region


End Class
