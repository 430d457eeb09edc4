''' <summary>
''' Offers a newer version: LookForUpdates appends the version to lblVersion, lists the changes in
''' lbChanges and installs on Yes.
''' </summary>
Public Class dlgCheckForUpdates
End Class
