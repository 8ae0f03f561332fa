''' <summary>
''' Groups Token, Usuario, Senha, Cnpj and Hash as settable strings, without any logic.
''' </summary>
Public Class ObjConsultaNumeroSerial
    Public Property Token As String
    Public Property Usuario As String
    Public Property Senha As String
    Public Property Cnpj As String
    Public Property Hash As String
End Class
