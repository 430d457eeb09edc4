''' <summary>
''' Declares a class with an empty body, adding no members or behaviour.
''' </summary>
Public Class CSVProgress

End Class
