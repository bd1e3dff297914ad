' Does the mail store's part for the event sink, and no more, on the store stand-in: it delivers
' one item into a folder and, where the folder or its mailbox's StoreEvents/GlobalEvents holds
' the registration item ChangeMessageClass.reg, creates the registered sink class and calls its
' OnSyncSave as the store does. Then it prints the item's message class, or that it was deleted.
'
' Usage: ChangeMessageClassExample.exe FolderURL ItemName MessageClass
Module Example
    Private Const PR_MESSAGE_CLASS As String = "http://schemas.microsoft.com/mapi/proptag/0x001A001E"
    Private Const PROP_SINKCLASS As String = "http://schemas.microsoft.com/exchange/events/SinkClass"
    ' EVT_SYNC_BEGIN and EVT_IS_DELIVERED: the begin phase of a save that delivered the item.
    Private Const SAVE_FLAGS As Integer = &H1000000 Or 8

    Private Class EventInfo
        Implements Exoledb.IExStoreEventInfo, Exoledb.IExStoreDispEventInfo

        Public ReadOnly Property EventRecord() As Object Implements Exoledb.IExStoreDispEventInfo.EventRecord

        Public Sub New(ByVal record As ADODB.Record)
            _EventRecord = record
        End Sub
    End Class

    Sub Main(ByVal args() As String)
        Dim folderUrl As String = args(0).TrimEnd("/"c)
        Dim itemUrl As String = folderUrl & "/" & args(1)
        Dim cnn As New ADODB.Connection
        cnn.Provider = "ExOLEDB.DataSource"
        cnn.Open(folderUrl)

        Dim item As New ADODB.Record
        item.Open(itemUrl, cnn, ADODB.ConnectModeEnum.adModeReadWrite, ADODB.RecordCreateOptionsEnum.adCreateNonCollection Or ADODB.RecordCreateOptionsEnum.adCreateOverwrite)
        item.Fields("DAV:ishidden").Value = False
        item.Fields(PR_MESSAGE_CLASS).Value = args(2)
        item.Fields.Update()

        Dim sinkClass As String = RegisteredSinkClass(folderUrl, cnn)
        If sinkClass = "" Then
            Console.WriteLine("No ChangeMessageClass.reg in this folder or its mailbox: the sink is not called.")
        Else
            CType(CreateObject(sinkClass), Exoledb.IExStoreSyncEvents).OnSyncSave(New EventInfo(item), itemUrl, SAVE_FLAGS)
        End If

        Dim result As New ADODB.Record
        Try
            result.Open(itemUrl, cnn)
            Console.WriteLine(args(1) & ": " & result.Fields(PR_MESSAGE_CLASS).Value.ToString)
        Catch ex As IO.FileNotFoundException
            Console.WriteLine(args(1) & ": deleted")
        End Try
    End Sub

    ''' <summary>The registration's sink class, or "" where neither place holds one.</summary>
    Private Function RegisteredSinkClass(ByVal folderUrl As String, ByVal cnn As ADODB.Connection) As String
        Dim mailboxUrl As String = folderUrl.Substring(0, folderUrl.LastIndexOf("/"c))
        For Each url As String In New String() {folderUrl, mailboxUrl & "/StoreEvents/GlobalEvents"}
            Dim reg As New ADODB.Record
            Try
                reg.Open(url & "/ChangeMessageClass.reg", cnn)
                Return reg.Fields(PROP_SINKCLASS).Value.ToString
            Catch ex As IO.FileNotFoundException
            End Try
        Next
        Return ""
    End Function
End Module
