''' <summary>
''' Holds one NumeroSerial string, with no behaviour or validation of its own.
''' </summary>
Public Class RetornoConcentrador
    Public Property NumeroSerial As String
End Class
