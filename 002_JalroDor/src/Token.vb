''' <summary>
''' Wraps a single Token string in an otherwise empty class with no checks.
''' </summary>
Public Class Token
    Public Property Token As String

End Class
