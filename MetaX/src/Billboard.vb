''' <summary>
''' Shows the news items from the update site; LookForUpdates fills and colours rtfText.
''' </summary>
Public Class Billboard
End Class
