''' <summary>
''' Orders ListView items by the text of one subitem column chosen at construction, default 0.
''' Column 5 is parsed with CDate and compared as dates, so its text must be a valid date; other
''' columns use culture-sensitive String.Compare.
''' </summary>
Friend Class ListViewItemComparer
    Implements IComparer
    Private col As Integer

    Public Sub New()
        col = 0
    End Sub

    Public Sub New(ByVal column As Integer)
        col = column
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Select Case col
            Case 5
                ' Use Datetime comparison
                Return (Date.Compare(CDate(CType(x, ListViewItem).SubItems(col).Text), _
                        CDate(CType(y, ListViewItem).SubItems(col).Text)))
            Case Else

                Return [String].Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)
        End Select
    End Function
End Class
