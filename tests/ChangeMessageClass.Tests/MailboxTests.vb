''' <summary>
''' Drives the setup form's mailbox lists against a fresh copy of the sample store, where each
''' mailbox is a folder and each registration item is a file, so the tests check their effects by
''' looking at files. ListView1 holds the store-wide row and ListView3 the mailboxes; a row is
''' checked when its registration item exists, and a check that differs from the store turns the row
''' red until btnChange or btnChangeSW applies it. The form's CheckItemExists,
''' CreateRegistrationItem and RemoveItem are also called directly. Any box the form raises is
''' answered through OnNextDialog, which is queued before the click that opens it.
''' </summary>
Public Class MailboxTests
    Inherits Sandbox

    ''' <summary>
    ''' Criteria fragment passed to CheckItemExists below, limiting the search to hidden items that
    ''' are not folders.
    ''' </summary>
    Private Const Hidden As String = " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false "

    ''' <summary>
    ''' Takes the first row whose text equals name and throws if there is none, so a missing mailbox
    ''' fails the test at the lookup.
    ''' </summary>
    Private Shared Function Row(ByVal list As ListView, ByVal name As String) As ListViewItem
        Return list.Items.Cast(Of ListViewItem)().First(Function(r) r.Text = name)
    End Function

    <Fact>
    Public Sub ListsShowThisServersMailboxesAndRefreshReloadsThem()
        WithLoadedForm(Sub(form)
                           ' The store-wide list holds just the system mailbox, checked because
                           ' the sample store already holds its GlobalEvents item.
                           Dim storeWide As ListViewItem = Assert.Single(form.ListView1.Items.Cast(Of ListViewItem)())
                           Assert.StartsWith("SystemMailbox{", storeWide.Text)
                           Assert.True(storeWide.Checked)

                           Dim rows As ListViewItem() = form.ListView3.Items.Cast(Of ListViewItem)().ToArray()
                           ' Rows come in name order; only the bold rows can be checked (see the
                           ' demo test), the check marks a mailbox whose Inbox holds the
                           ' registration item, which is only Test One here, and the fourth column
                           ' marks Bob Jones as disabled.
                           Assert.Equal({"Alice Smith", "Bob Jones", "Test One", "Test Two"}, rows.Select(Function(r) r.Text))
                           Assert.Equal({False, False, True, True}, rows.Select(Function(r) r.Font.Bold))
                           Assert.Equal({False, False, True, False}, rows.Select(Function(r) r.Checked))
                           Assert.Equal({"", "disabled", "", ""}, rows.Select(Function(r) r.SubItems(3).Text))

                           ' Removing the item file and refreshing must clear the check, so
                           ' Refresh rereads the store rather than keeping the earlier state.
                           File.Delete(ItemPath("testone", "Inbox"))
                           form.cmdRefreshFolders.PerformClick()
                           Assert.False(Row(form.ListView3, "Test One").Checked)
                       End Sub)
    End Sub

    <Fact>
    Public Sub CheckItemExistsTellsFoundMissingAndFailed()
        WithLoadedForm(Sub(form)
                           ' 1 means found (the lower-case inbox still matches the store's Inbox),
                           ' 0 means missing, and -1 means the mailbox could not be read, which
                           ' also appends the URL and folder with " - ERROR" to txtErr.
                           Assert.Equal(1, form.CheckItemExists(MailboxRoot & "/testone", "inbox", "ChangeMessageClass.reg", Hidden, False, form.cnn1))
                           Assert.Equal(0, form.CheckItemExists(MailboxRoot & "/testtwo", "inbox", "ChangeMessageClass.reg", Hidden, False, form.cnn1))
                           Assert.Equal(-1, form.CheckItemExists(MailboxRoot & "/nobody", "StoreEvents/GlobalEvents", "ChangeMessageClass.reg", Hidden, True, form.cnn1))
                           Assert.Contains(MailboxRoot & "/nobody/StoreEvents/GlobalEvents - ERROR", form.txtErr.Text)
                       End Sub)
    End Sub

    <Fact>
    Public Sub CreateRegistrationItemThenRemoveItem()
        WithLoadedForm(Sub(form)
                           ' Arguments in order: mailbox URL, folder, item name, event, sink
                           ' class, match scope, criteria and priority; the returned URL carries
                           ' the store's own folder casing.
                           Dim folder As String = form.CreateRegistrationItem(MailboxRoot & "/testtwo", "inbox", "ChangeMessageClass.reg", "onsyncsave", "Sink.Class", "SHALLOW", " WHERE ""DAV:ishidden"" = FALSE", "50000")
                           Assert.Equal(MailboxRoot & "/testtwo/Inbox", folder)
                           Dim item As String() = File.ReadAllLines(ItemPath("testtwo", "Inbox"))
                           ' The item file holds one property=value line per field, and the item
                           ' itself is saved hidden.
                           Assert.Contains("DAV:ishidden=True", item)
                           Assert.Contains("http://schemas.microsoft.com/exchange/events/SinkClass=Sink.Class", item)
                           Assert.Contains("http://schemas.microsoft.com/exchange/events/priority=50000", item)

                           ' True once the file is removed; a second call finds nothing to remove
                           ' and gives False.
                           Assert.True(form.RemoveItem(MailboxRoot & "/testtwo", "inbox", "ChangeMessageClass.reg"))
                           Assert.False(File.Exists(ItemPath("testtwo", "Inbox")))
                           Assert.False(form.RemoveItem(MailboxRoot & "/testtwo", "inbox", "ChangeMessageClass.reg", False))
                       End Sub)
    End Sub

    <Fact>
    Public Sub ChangeRegistersACheckedBoldRowAndRemovesAnUncheckedOne()
        WithLoadedForm(Sub(form)
                           form.btnInstall.PerformClick()
                           Row(form.ListView3, "Test Two").Checked = True
                           Row(form.ListView3, "Test One").Checked = False
                           ' Checking Test Two turns it red and enables Change; Change then writes
                           ' its item with the SHALLOW scope, deletes the item of the unchecked
                           ' Test One, and both rows go back to black.
                           Assert.Equal(Color.Red, Row(form.ListView3, "Test Two").ForeColor)
                           Assert.True(form.btnChange.Enabled)

                           form.btnChange.PerformClick()
                           Assert.Contains("http://schemas.microsoft.com/exchange/events/MatchScope=SHALLOW", File.ReadAllLines(ItemPath("testtwo", "Inbox")))
                           Assert.False(File.Exists(ItemPath("testone", "Inbox")))
                           Assert.Equal(Color.Black, Row(form.ListView3, "Test Two").ForeColor)
                           Assert.Equal(Color.Black, Row(form.ListView3, "Test One").ForeColor)
                       End Sub)
    End Sub

    <Fact>
    Public Sub StoreWideChangeRemovesAnUncheckedRowsItem()
        WithLoadedForm(Sub(form)
                           ' Unchecking the store-wide row and applying with btnChangeSW deletes
                           ' the system mailbox's GlobalEvents item and clears the red.
                           form.ListView1.Items(0).Checked = False
                           form.btnChangeSW.PerformClick()
                           Assert.False(File.Exists(ItemPath("SystemMailbox{3F2504E0-4F89-11D3-9A0C-0305E82C3301}", "StoreEvents/GlobalEvents")))
                           Assert.Equal(Color.Black, form.ListView1.Items(0).ForeColor)
                       End Sub)
    End Sub

    <Fact>
    Public Sub TheDemoChecksOnlyBoldRowsAndNoStoreWideRow()
        WithLoadedForm(Sub(form)
                           Dim refused As Integer = 0
                           form.btnInstall.PerformClick()
                           ' Queued before the check change because the refusal box is modal: the
                           ' timer fires inside the box's message loop, counts the refusal and
                           ' presses OK, so the assignment can return.
                           OnNextDialog(form.Text, Sub(box)
                                                       refused += 1
                                                       ClickButton(box, "OK")
                                                   End Sub)
                           Row(form.ListView3, "Alice Smith").Checked = True
                           ' Alice Smith is not bold, so her check is undone after the refusal.
                           Assert.False(Row(form.ListView3, "Alice Smith").Checked)

                           form.ListView1.Items(0).Checked = False
                           OnNextDialog(form.Text, Sub(box)
                                                       refused += 1
                                                       ClickButton(box, "OK")
                                                   End Sub)
                           ' Unchecking the store-wide row is allowed, but checking it again is
                           ' refused and reverted; a count of 2 shows each refusal showed its box.
                           form.ListView1.Items(0).Checked = True
                           Assert.False(form.ListView1.Items(0).Checked)
                           Assert.Equal(2, refused)
                       End Sub)
    End Sub

    <Fact>
    Public Sub CheckAllAndUncheckAllChangeOnlyBoldRows()
        WithLoadedForm(Sub(form)
                           form.btnInstall.PerformClick()
                           ' The first click here unchecks every row and relabels the button Check
                           ' All; the second checks only the bold rows, relabels it Uncheck All,
                           ' and Test Two turns red as it has no item yet.
                           form.cmdCheckAll.PerformClick()
                           Assert.Equal("Check All", form.cmdCheckAll.Text)
                           Assert.Equal({False, False, False, False}, form.ListView3.Items.Cast(Of ListViewItem)().Select(Function(r) r.Checked))
                           form.cmdCheckAll.PerformClick()
                           Assert.Equal("Uncheck All", form.cmdCheckAll.Text)
                           Assert.Equal({False, False, True, True}, form.ListView3.Items.Cast(Of ListViewItem)().Select(Function(r) r.Checked))
                           Assert.Equal(Color.Red, Row(form.ListView3, "Test Two").ForeColor)
                       End Sub)
    End Sub

    <Fact>
    Public Sub AFailedRegistrationShowsItsErrorUntilClearErrors()
        WithLoadedForm(Sub(form)
                           form.btnInstall.PerformClick()
                           ' Deleting the mailbox folder makes registering Test Two fail, so the
                           ' error names its URL, txtErr and Command3 appear, and the row's check
                           ' is undone.
                           Directory.Delete(Path.Combine(Store, "testtwo"), True)
                           Row(form.ListView3, "Test Two").Checked = True
                           form.btnChange.PerformClick()
                           Assert.Contains(MailboxRoot & "/testtwo - ERROR", form.txtErr.Text)
                           Assert.True(form.txtErr.Visible And form.Command3.Visible)
                           Assert.False(Row(form.ListView3, "Test Two").Checked)

                           ' Command3 empties and hides the error text and hides itself.
                           form.Command3.PerformClick()
                           Assert.Equal("", form.txtErr.Text)
                           Assert.False(form.txtErr.Visible Or form.Command3.Visible)
                       End Sub)
    End Sub
End Class
