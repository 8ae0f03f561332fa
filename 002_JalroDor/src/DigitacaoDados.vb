''' <summary>
''' Types a value into the window in front, one key at a time.
''' </summary>
Public Class DigitacaoDados
    Public Sub SendString(ByVal Valor As String)
        For Each c As Char In Valor
            ' SendKeys reads these characters as commands, so each is sent between braces.
            SendKeys.SendWait(If("+^%~(){}".Contains(c), "{" & c & "}", c.ToString))
        Next
    End Sub
End Class
