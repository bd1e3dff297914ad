''' <summary>
''' Tests the message-class sink end to end. Each test first writes a rule set to the ini file.
''' Deliver then creates an Inbox item with a chosen class through the Exchange OLE DB provider and
''' calls the sink's synchronous save handler on it. The result is read back from the item's file,
''' so a missing file means the sink deleted the item. The tests cover rule order, case, mailbox
''' names, event flags and blank targets.
''' </summary>
Public Class SinkTests
    Inherits Sandbox

    Private Const PR_MESSAGE_CLASS As String = "http://schemas.microsoft.com/mapi/proptag/0x001A001E"
    Private Const BeginDelivered As Integer = &H1000000 Or 8

    ''' <summary>
    ''' Hands the sink the open record through EventRecord, standing in for the store's event info.
    ''' </summary>
    Private Class EventInfo
        Implements Exoledb.IExStoreEventInfo, Exoledb.IExStoreDispEventInfo
        Public Property EventRecord() As Object Implements Exoledb.IExStoreDispEventInfo.EventRecord
    End Class

    ''' <summary>Each rule is "original|action|target", numbered from 1.</summary>
    Private Shared Sub WriteRules(ByVal ParamArray rules() As String)
        Dim lines As New List(Of String) From {"[ChangeMessageClass RuleSet1]"}
        For i As Integer = 1 To rules.Length
            ' Each rule needs all three fields, or indexing parts(2) throws.
            Dim parts As String() = rules(i - 1).Split("|"c)
            lines.AddRange({"OrigMsgClass" & i & "=" & parts(0), "Action" & i & "=" & parts(1), "TargetMsgClass" & i & "=" & parts(2)})
        Next
        ' Overwrites the whole ini file, so rules never carry over between tests.
        File.WriteAllLines(IniFile, lines)
    End Sub

    ''' <summary>
    ''' Delivers an item of that class into the mailbox's Inbox and calls the sink, created by its
    ''' ProgID as the store does; gives the class afterwards, or "deleted".
    ''' </summary>
    Private Function Deliver(ByVal mailbox As String, ByVal messageClass As String, Optional ByVal flags As Integer = BeginDelivered) As String
        Dim url As String = MailboxRoot & "/" & mailbox & "/Inbox/New.EML"
        Dim cnn As New ADODB.Connection With {.Provider = "ExOLEDB.DataSource"}
        Dim item As New ADODB.Record
        item.Open(url, cnn, ADODB.ConnectModeEnum.adModeReadWrite, ADODB.RecordCreateOptionsEnum.adCreateOverwrite)
        item.Fields(PR_MESSAGE_CLASS).Value = messageClass
        item.Fields.Update()

        Dim sink As Exoledb.IExStoreSyncEvents = CType(CreateObject("ChangeMessageClass.ChangeMessageClass.ChangeMessageClassCls"), Exoledb.IExStoreSyncEvents)
        sink.OnSyncSave(New EventInfo With {.EventRecord = item}, url, flags)

        Dim file As String = ItemPath(mailbox, "Inbox", "New.EML")
        If Not IO.File.Exists(file) Then Return "deleted"
        ' Takes the one line starting with the property name and drops the name plus one separator
        ' character, so a line such as the tag followed by "=IPM.Note" gives "IPM.Note".
        Return IO.File.ReadAllLines(file).Single(Function(l) l.StartsWith(PR_MESSAGE_CLASS)).Substring(PR_MESSAGE_CLASS.Length + 1)
    End Function

    <Fact>
    Public Sub AConvertRuleRewritesTheClass()
        WriteRules("IPM.Note.X|convert to|IPM.Note")
        Assert.Equal("IPM.Note", Deliver("testone", "IPM.Note.X"))
    End Sub

    <Fact>
    Public Sub ADeleteRuleDeletesTheItem()
        WriteRules("IPM.Note.Y|delete|IPM.Trash")
        Assert.Equal("deleted", Deliver("testone", "IPM.Note.Y"))
    End Sub

    <Fact>
    Public Sub TheFirstMatchingRuleWins()
        ' The first rule's class does not match; the second matches and stops the search, so the
        ' third never deletes.
        WriteRules("IPM.Other|delete|IPM.Trash", "IPM.Note.X|convert to|IPM.Note.First", "IPM.Note.X|delete|IPM.Trash")
        Assert.Equal("IPM.Note.First", Deliver("testone", "IPM.Note.X"))
    End Sub

    <Fact>
    Public Sub ClassAndActionMatchIgnoringCase()
        WriteRules("ipm.note.x|CONVERT TO|IPM.Note")
        Assert.Equal("IPM.Note", Deliver("testone", "IPM.NOTE.X"))
    End Sub

    <Fact>
    Public Sub AMailboxWithoutTestInItsNameIsLeftAlone()
        WriteRules("IPM.Note.X|delete|IPM.Trash")
        ' The sink acts only on mailboxes whose name contains "test", so even a matching rule
        ' leaves this item alone.
        Assert.Equal("IPM.Note.X", Deliver("asmith", "IPM.Note.X"))
    End Sub

    <Theory>
    <InlineData(8)>
    <InlineData(&H1000000)>
    <InlineData(&H1000000 Or 8 Or 2)>
    Public Sub OnlyTheBeginPhaseOfADeliveredItemIsChanged(ByVal flags As Integer)
        WriteRules("IPM.Note.X|delete|IPM.Trash")
        ' Each flag value here differs from the default combination, so the item keeps its class.
        Assert.Equal("IPM.Note.X", Deliver("testone", "IPM.Note.X", flags))
    End Sub

    <Fact>
    Public Sub ARuleWithABlankTargetIsSkipped()
        ' The first rule has an empty target and is passed over, so the second rule converts the
        ' item.
        WriteRules("IPM.Note.X|delete|", "IPM.Note.X|convert to|IPM.Note")
        Assert.Equal("IPM.Note", Deliver("testone", "IPM.Note.X"))
    End Sub
End Class
