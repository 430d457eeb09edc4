''' <summary>
''' The check box beside each tag field on the main window; its look and text come from the
''' main window's resources.
''' </summary>
Public Class ImageCheckbox
    Inherits CheckBox
End Class
