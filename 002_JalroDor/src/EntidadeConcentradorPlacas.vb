''' <summary>
''' Carries CNPJ, Senha and Token together as settable strings, without any checks.
''' </summary>
Public Class EntidadeConcentradorPlacas
    Public Property CNPJ As String
    Public Property Senha As String
    Public Property Token As String
End Class
