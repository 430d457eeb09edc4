''' <summary>
''' Orders ListViewItem objects by where their ImageIndex appears in the searchOrder array. Compare
''' casts both arguments to ListViewItem and maps each image index through GetIndex to its position
''' in that array, then returns -1, 0 or 1 by comparing the positions. An index not found in
''' searchOrder ranks as 3.
''' </summary>
Public Class ListViewSorter
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim index1, index2 As Integer

        Dim listItem1 As ListViewItem = CType(x, ListViewItem)
        Dim listItem2 As ListViewItem = CType(y, ListViewItem)

        index1 = GetIndex(listItem1.ImageIndex)
        index2 = GetIndex(listItem2.ImageIndex)
        If index1 < index2 Then
            Return -1
        ElseIf index1 > index2 Then
            Return 1
        Else
            Return 0
        End If
    End Function

    Public Function GetIndex(ByVal index As Integer) As Integer
        Dim i As Integer
        For i = 0 To searchOrder.Length - 1
            If searchOrder(i) = index Then
                Return i
            End If
        Next

        Return 3
    End Function
End Class
