''' <summary>
''' Tests the message-class rules kept in ListView2 and in the rules file beside the program, whose
''' section [ChangeMessageClass RuleSet1] holds numbered OrigMsgClassN, ActionN and TargetMsgClassN
''' keys. Rules are added and edited through the modal frmAddEdit dialog and deleted after a
''' confirmation box, and every change must leave the list and the file alike. basSettings writes
''' and reads the file directly, while ListViewColumnSorter and basGlobals.HandleColumnClick sort
''' the mailbox list by a clicked column.
''' </summary>
Public Class RulesTests
    Inherits Sandbox

    ''' <summary>
    ''' Joins each row's cells with |, so number, original class, action and target give
    ''' "1|IPM.Note.X|convert to|IPM.Note" and whole lists compare as string arrays.
    ''' </summary>
    Private Shared Function Rows(ByVal list As ListView) As String()
        Return list.Items.Cast(Of ListViewItem)().Select(Function(r) String.Join("|", r.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))).ToArray()
    End Function

    ''' <summary>
    ''' Fills the dialog's three combo boxes and presses OK; it runs from an OnNextDialog handler
    ''' because the dialog is modal.
    ''' </summary>
    Private Shared Sub FillRule(ByVal dialog As Form, ByVal original As String, ByVal action As String, ByVal target As String)
        Dim rule As WindowsApplication1.frmAddEdit = CType(dialog, WindowsApplication1.frmAddEdit)
        rule.ComboSMTPHeaders.Text = original
        rule.ComboAction.Text = action
        rule.ComboTargets.Text = target
        ClickButton(rule, "OK")
    End Sub

    <Fact>
    Public Sub AddAndEditThroughTheRuleDialog()
        WithLoadedForm(Sub(form)
                           ' Each handler is queued before its click, since the click returns only
                           ' once the modal dialog closes.
                           OnNextDialog("New Rule", Sub(dialog) FillRule(dialog, "IPM.Note.X", "convert to", "IPM.Note"))
                           form.cmdAdd.PerformClick()
                           OnNextDialog("New Rule", Sub(dialog)
                                                        ' The second New Rule dialog opens empty, so nothing
                                                        ' carries over from the first; rules are numbered 1
                                                        ' and 2 in the order added.
                                                        Assert.Equal("", CType(dialog, WindowsApplication1.frmAddEdit).ComboSMTPHeaders.Text)
                                                        FillRule(dialog, "IPM.Note.Y", "delete", "IPM.Trash")
                                                    End Sub)
                           form.cmdAdd.PerformClick()
                           Assert.Equal({"1|IPM.Note.X|convert to|IPM.Note", "2|IPM.Note.Y|delete|IPM.Trash"}, Rows(form.ListView2))

                           form.ListView2.Items(0).Selected = True
                           Dim shown As String = ""
                           OnNextDialog("Edit Rule", Sub(dialog)
                                                         ' Edit opens the dialog on the selected row's values
                                                         ' and writes the change both to the list and, under
                                                         ' the rule's number, to the file.
                                                         shown = CType(dialog, WindowsApplication1.frmAddEdit).ComboSMTPHeaders.Text
                                                         FillRule(dialog, "IPM.Note.X", "convert to", "IPM.Note.Z")
                                                     End Sub)
                           form.cmdEdit.PerformClick()
                           Assert.Equal("IPM.Note.X", shown)
                           Assert.Equal({"1|IPM.Note.X|convert to|IPM.Note.Z", "2|IPM.Note.Y|delete|IPM.Trash"}, Rows(form.ListView2))
                           Assert.Contains("TargetMsgClass1=IPM.Note.Z", File.ReadAllLines(IniFile))

                           form.ListView2.Items(1).Selected = True
                           OnNextDialog("Edit Rule", Sub(dialog)
                                                         ' Pressing OK without changes keeps the second rule
                                                         ' as it was, and its target was shown in the dialog.
                                                         shown = CType(dialog, WindowsApplication1.frmAddEdit).ComboTargets.Text
                                                         ClickButton(dialog, "OK")
                                                     End Sub)
                           form.cmdEdit.PerformClick()
                           Assert.Equal("IPM.Trash", shown)
                           Assert.Equal("2|IPM.Note.Y|delete|IPM.Trash", Rows(form.ListView2)(1))
                       End Sub)
    End Sub

    <Fact>
    Public Sub DeleteDeleteAllAndRefreshKeepTheListAndTheFileAlike()
        ' Two rules are written before loading so that the form starts with them.
        File.WriteAllLines(IniFile, {"[ChangeMessageClass RuleSet1]", "OrigMsgClass1=A", "Action1=delete", "TargetMsgClass1=T", "OrigMsgClass2=B", "Action2=convert to", "TargetMsgClass2=C"})
        WithLoadedForm(Sub(form)
                           form.ListView2.Items(0).Selected = True
                           ' Deleting rule 1 is confirmed with Yes; the remaining rule becomes
                           ' number 1 in the list, and the file's keys are rewritten from 1.
                           OnNextDialog(form.Text, Sub(box) ClickButton(box, "Yes"))
                           form.cmdDelete.PerformClick()
                           Assert.Equal({"1|B|convert to|C"}, Rows(form.ListView2))
                           Assert.Equal({"[ChangeMessageClass RuleSet1]", "OrigMsgClass1=B", "Action1=convert to", "TargetMsgClass1=C"}, File.ReadAllLines(IniFile))

                           OnNextDialog(form.Text, Sub(box) ClickButton(box, "Yes"))
                           ' Delete All leaves the file with no lines, not even the section
                           ' header.
                           form.cmdDeleteAll.PerformClick()
                           Assert.Empty(form.ListView2.Items)
                           Assert.Empty(File.ReadAllLines(IniFile))

                           File.WriteAllLines(IniFile, {"[ChangeMessageClass RuleSet1]", "OrigMsgClass1=D", "Action1=delete", "TargetMsgClass1=E"})
                           ' Refresh rereads a file written outside the form and replaces the
                           ' list.
                           form.cmdRefreshRules.PerformClick()
                           Assert.Equal({"1|D|delete|E"}, Rows(form.ListView2))
                       End Sub)
    End Sub

    <Fact>
    Public Sub SaveSettingsAndRestoreSettingsRoundTrip()
        Dim saved As New ListView
        saved.Items.Add(New ListViewItem({"1", "IPM.Note.X", "convert to", "IPM.Note"}))
        saved.Items.Add(New ListViewItem({"2", "IPM.Note.Y", "delete", "IPM.Trash"}))
        ' Writes the file from the list; restoring into a list with a stray row must drop that row
        ' and give back the same cells.
        WindowsApplication1.basSettings.SaveSettings(saved)

        Dim restored As New ListView
        restored.Items.Add("left over")
        WindowsApplication1.basSettings.RestoreSettings(restored)
        Assert.Equal(Rows(saved), Rows(restored))
    End Sub

    <Fact>
    Public Sub AGapInTheNumberingEndsTheRules()
        ' Rule 3 follows rule 1 with no rule 2, so reading stops at the missing number and rule 3
        ' is never loaded.
        File.WriteAllLines(IniFile, {"[ChangeMessageClass RuleSet1]", "OrigMsgClass1=A", "Action1=delete", "TargetMsgClass1=T", "OrigMsgClass3=B", "Action3=delete", "TargetMsgClass3=T"})
        Dim restored As New ListView
        WindowsApplication1.basSettings.RestoreSettings(restored)
        Assert.Equal({"1|A|delete|T"}, Rows(restored))
    End Sub

    <Fact>
    Public Sub TheSorterOrdersByTheColumnIgnoringCaseEitherWay()
        ' Compares column 1 ignoring case: alpha comes before Beta ascending although the first
        ' cells, z and a, order the other way; Descending flips the sign and None reports the pair
        ' equal.
        Dim sorter As New WindowsApplication1.ListViewColumnSorter With {.SortColumn = 1, .Order = SortOrder.Ascending}
        Dim a As New ListViewItem({"z", "alpha"}), b As New ListViewItem({"a", "Beta"})
        Assert.True(sorter.Compare(a, b) < 0)
        sorter.Order = SortOrder.Descending
        Assert.True(sorter.Compare(a, b) > 0)
        sorter.Order = SortOrder.None
        Assert.Equal(0, sorter.Compare(a, b))
    End Sub

    <Fact>
    Public Sub AColumnClickSortsByItAndASecondReversesWithTheArrow()
        WithLoadedForm(Sub(form)
                           Dim sorter As WindowsApplication1.ListViewColumnSorter = CType(form.ListView3.ListViewItemSorter, WindowsApplication1.ListViewColumnSorter)
                           ' First click on column 3 sorts ascending: the empty status cells come
                           ' before "disabled", so Bob Jones ends last, and only that column shows
                           ' uparrow; a second click on it sorts descending with downarrow.
                           WindowsApplication1.basGlobals.HandleColumnClick(3, sorter, form.ListView3)
                           Assert.Equal("Bob Jones", form.ListView3.Items(3).Text)
                           Assert.Equal({"", "", "", "uparrow"}, form.ListView3.Columns.Cast(Of ColumnHeader)().Select(Function(c) c.ImageKey))
                           WindowsApplication1.basGlobals.HandleColumnClick(3, sorter, form.ListView3)
                           Assert.Equal("Bob Jones", form.ListView3.Items(0).Text)
                           Assert.Equal("downarrow", form.ListView3.Columns(3).ImageKey)
                       End Sub)
    End Sub

    <Fact>
    Public Sub RefreshAfterSortingByALaterColumnKeepsEachRowsOwnCells()
        WithLoadedForm(Sub(form)
                           ' After sorting by the account column, Refresh reloads the list; each
                           ' name must still sit with its own account, status, bold mark and
                           ' check.
                           WindowsApplication1.basGlobals.HandleColumnClick(2, CType(form.ListView3.ListViewItemSorter, WindowsApplication1.ListViewColumnSorter), form.ListView3)
                           form.cmdRefreshFolders.PerformClick()
                           Dim rows As ListViewItem() = form.ListView3.Items.Cast(Of ListViewItem)().ToArray()
                           Assert.Equal({"Alice Smith|asmith|", "Bob Jones|bjones|disabled", "Test One|testone|", "Test Two|testtwo|"}, rows.Select(Function(r) r.Text & "|" & r.SubItems(2).Text & "|" & r.SubItems(3).Text))
                           Assert.Equal({False, False, True, True}, rows.Select(Function(r) r.Font.Bold))
                           Assert.Equal({False, False, True, False}, rows.Select(Function(r) r.Checked))
                       End Sub)
    End Sub
End Class
