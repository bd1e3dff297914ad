Module basGlobals

    Public Const strAppName As String = "ChangeMessageClass"

    Public lvwColumnSorter4 As New ListViewColumnSorter
    Public blnExit As Boolean

    Public sPrevtxtPickUpText As String
    Public sExchVersion As String
    Public blnRealClick As Boolean

''' <summary>
''' blnRealClick is False only while these two assignments run. Clearing the text first makes
''' assigning s a change even when it equals the current text.
''' </summary>
Public Sub RefreshComboTargets(ByVal s As String)
    On Error Resume Next
    With frmAddEdit

        blnRealClick = False
        .ComboTargets.Text = ""
        .ComboTargets.Text = s
        blnRealClick = True

    End With
End Sub
''' <summary>
''' A click on the current sort column flips the order. A click on any other column sorts it
''' ascending.
''' </summary>
Public Sub HandleColumnClick(ByRef ColIdx As Integer, ByRef lvwColumnSorter As ListViewColumnSorter, ByVal LV As ListView)
Dim ele As Object
Dim bln As Boolean

    'The next line of code is redundant when reusing same column, 
    'all we are doing is checking to see if we will be using the same
    'column with which to sort, in which case we change the order.
    '
    'if new column then set it to sort ascending, otherwise calculate
    'opposite order and then setup sort
    On Error Resume Next

    If ColIdx = lvwColumnSorter.SortColumn Then 'If the current sort column is ColIdx
    'is coming from the column header click.
        'if current sort is ascending then change it to a descending sort
        If lvwColumnSorter.Order = SortOrder.Ascending Then
            lvwColumnSorter.Order = SortOrder.Descending
            'else the current sort is not ascending so change it to ascending.
        Else
            lvwColumnSorter.Order = SortOrder.Ascending
        End If
    Else
        ' lvwcolumnsorter.SortColumn is not equal to ColIdx
        'so then set the sort column to the current column click 
        'and sort the ascending direction.
        lvwColumnSorter.SortColumn = ColIdx
        lvwColumnSorter.Order = SortOrder.Ascending
    End If

    LV.Sort() 'Perform the sort with these new sort options.

    'now set the image cue so the user knows which column
    'is sorted
    For Each ele In LV.Columns

        ' The arrow goes on the column whose display position equals ColIdx. Every other column
        ' loses its image.
        If ColIdx = ele.DisplayIndex Then

            If lvwColumnSorter.Order = SortOrder.Ascending Then
                ele.ImageKey = "uparrow"
            Else
                ele.ImageKey = "downarrow"
            End If

            bln = False
            ' Count is checked because Item(0) fails on an empty selection.
            If LV.SelectedItems.Count > 0 Then
                bln = LV.SelectedItems.Item(0).Selected()
            End If

            If bln Then
                LV.SelectedItems.Item(0).EnsureVisible()
            End If
        Else
            ele.ImageKey = ""
        End If

    Next

End Sub

''' <summary>
''' A row must be selected in ListView2 with at least four subitems, since this has no error
''' handler. For "delete" the target combo is not refreshed, but txtPrevURL is still set.
''' </summary>
Public Sub FillOutTheForm()
Dim s As String
    With frmAddEdit

       .ComboSMTPHeaders.Text = Trim(InstAllForm.ListView2.SelectedItems.Item(0).SubItems(1).Text)
       .ComboAction.Text = Trim(InstAllForm.ListView2.SelectedItems.Item(0).SubItems(2).Text)

        s = Trim(InstAllForm.ListView2.SelectedItems.Item(0).SubItems(3).Text)

        If .ComboAction.Text <> "delete" Then
            RefreshComboTargets(s)
        End If

        .txtPrevURL.Text = s

    End With 'frmAddEdit
 
End Sub

End Module
