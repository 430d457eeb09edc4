' Stand-in for the app store's in-app purchase (billing) service, which can't be had here. It answers
' unpaid for every product. Only a test's own call to SetPurchasedForTest may mark a product paid; the
' program never calls it.
Namespace InAppPurchaseLibrary
    Public NotInheritable Class InAppPurchase
        Private Shared ReadOnly paid As New HashSet(Of String)

        Private Sub New()
        End Sub

        Public Shared Function IsPurchased(productId As String) As Boolean
            SyncLock paid
                Return paid.Contains(productId)
            End SyncLock
        End Function

        ''' <summary>For tests only.</summary>
        Public Shared Sub SetPurchasedForTest(productId As String, isPaid As Boolean)
            SyncLock paid
                If isPaid Then paid.Add(productId) Else paid.Remove(productId)
            End SyncLock
        End Sub
    End Class
End Namespace
