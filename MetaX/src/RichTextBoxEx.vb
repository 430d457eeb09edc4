Namespace RichTextBoxLinks
    ''' <summary>
    ''' The rich text box of the low-memory warning.
    ''' </summary>
    Public Class RichTextBoxEx
        Inherits RichTextBox
    End Class
End Namespace
