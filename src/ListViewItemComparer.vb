''' <summary>
''' Orders ListView items by comparing the text of each item's Tag from index twelve onward.
''' </summary>
Class ListViewItemComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
                    Implements IComparer.Compare
        Dim xRssi As String = CType(x, ListViewItem).Tag.Substring(12)
        Dim yRssi As String = CType(y, ListViewItem).Tag.Substring(12)
        ' Digits compare as text, character by character, so "9" sorts after "10".
        Return [String].Compare(xRssi, yRssi)
    End Function

End Class
