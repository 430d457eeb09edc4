Option Compare Text
Option Strict Off
Public Class VMWarning

  ''' <summary>
  ''' rtbWarning stays Nothing until InitializeComponent runs, so use it only after.
  ''' </summary>
  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

End Class
