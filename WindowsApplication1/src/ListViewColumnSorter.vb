Imports System.Collections

''' <summary>
''' Sorts ListView rows by the text in SortColumn, ignoring case, in the direction of Order.
''' SortOrder.None leaves the rows as they are.
''' </summary>
Public Class ListViewColumnSorter
    Implements IComparer

    Public Property SortColumn() As Integer = 0
    Public Property Order() As SortOrder = SortOrder.None

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim result As Integer
        result = String.Compare(CellText(x), CellText(y), True)
        If Order = SortOrder.Ascending Then
            Return result
        ElseIf Order = SortOrder.Descending Then
            Return -result
        End If
        Return 0
    End Function

    ''' <summary>
    ''' A row with no cell in SortColumn compares as an empty text: the ListView sorts on each
    ''' Items.Add, before the load has added the new row's cells.
    ''' </summary>
    Private Function CellText(ByVal row As Object) As String
        Dim item As ListViewItem = CType(row, ListViewItem)
        If SortColumn < item.SubItems.Count Then Return item.SubItems(SortColumn).Text
        Return ""
    End Function
End Class
