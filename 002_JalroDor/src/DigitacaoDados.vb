''' <summary>
''' Types a value into the window in front, one key at a time.
''' </summary>
Public Class DigitacaoDados
    Public Sub SendString(ByVal Valor As String)
        For Each c As Char In Valor
            SendKeys.SendWait(Tecla(c))
        Next
    End Sub

    ' SendKeys reads these characters as commands, so each is sent between braces.
    Public Shared Function Tecla(ByVal c As Char) As String
        Return If("+^%~(){}".Contains(c), "{" & c & "}", c.ToString)
    End Function
End Class
