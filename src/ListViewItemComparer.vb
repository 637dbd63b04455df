Class ListViewItemComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
                    Implements IComparer.Compare
        Dim l_reply As Integer = -1

        Dim xCompare = CType(x, ListViewItem).Tag
        ' Every Tag must be a string of at least twelve characters, or Substring throws.
        Dim objX As String = xCompare.Substring(12)
        Dim YCompare = CType(y, ListViewItem).Tag
        Dim objy As String = YCompare.Substring(12)
        ' Uses the current culture's comparison rules.
        l_reply = [String].Compare(objX, objy)
        Return l_reply
    End Function

End Class
