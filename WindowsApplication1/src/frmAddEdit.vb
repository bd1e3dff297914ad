''' <summary>
''' The rule dialog, used through its default instance. As "New Rule" it opens with empty fields
''' and OK adds a row to InstAllForm's ListView2; as "Edit Rule" it shows the row that
''' FillOutTheForm put in and OK replaces the selected row (with none selected, it adds one). OK
''' then saves and reloads the rules. Cancel changes nothing.
''' </summary>
Public Class frmAddEdit

    Private Sub frmAddEdit_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            ' Mono's ShowDialog disables every open form, this one too when cmdEdit has shown it
            ' before.
            Me.Enabled = True
            If Me.Text = "New Rule" Then
                Me.ComboSMTPHeaders.Text = ""
                Me.ComboAction.SelectedIndex = -1
                Me.ComboTargets.Text = ""
                Me.txtPrevURL.Text = ""
            Else
                ' FillOutTheForm keeps the row's target in txtPrevURL, for a delete rule too.
                Me.ComboTargets.Text = Me.txtPrevURL.Text
            End If
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim ListViewItem1 As ListViewItem

        With InstAllForm.ListView2
            If Me.Text = "Edit Rule" And .SelectedItems.Count > 0 Then
                ListViewItem1 = .SelectedItems(0)
            Else
                ListViewItem1 = .Items.Add(CStr(.Items.Count + 1))
                ListViewItem1.SubItems.AddRange(New String() {"", "", ""})
            End If
            ListViewItem1.SubItems(1).Text = Trim(Me.ComboSMTPHeaders.Text)
            ListViewItem1.SubItems(2).Text = Me.ComboAction.Text
            ListViewItem1.SubItems(3).Text = Trim(Me.ComboTargets.Text)
        End With

        basSettings.SaveSettings(InstAllForm.ListView2)
        basSettings.RestoreSettings(InstAllForm.ListView2)
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
End Class
