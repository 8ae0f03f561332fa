' Reads as the port hands them to the form, looked up on the concentrador stand-in.
Public Class LeituraTests
    Inherits Teste

    <Fact>
    Public Sub J6_StatusDoServidor()
        ' With the server running the status reads "Conectado". With noAr:=False the URL points at
        ' a free port where nothing answers, so it reads "Desconectado".
        IniciaConcentrador()
        Assert.Equal("Conectado", New JalroDor.Principal().lbStatusServidor.Text)
        IniciaConcentrador(noAr:=False)
        Assert.Equal("Desconectado", New JalroDor.Principal().lbStatusServidor.Text)
    End Sub

    <Fact>
    Public Sub J7_PlacaEncontradaEDigitada()
        IniciaConcentrador()
        Dim tela As New JalroDor.Principal()
        ' The 94 bytes alone make a complete plate. The second read repeats them followed by CR LF
        ' (0D0A), which is logged as a new QR code. Both reads type SN0001, so the text splits
        ' into three parts, counting two.
        Le(tela, PlacaHex)
        Le(tela, PlacaHex & "0D0A")
        Dim log = LeLog()
        Assert.Contains("HASH - ACA717E5BB62BFDD5BBFDED78C8987A", log)
        Assert.Contains("QRCode Novo - Hexadecimal - 0D0A", log)
        Assert.Equal(2, log.Split({"DigitaDado - For Each - SN0001"}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub J7_PlacaNaoEncontradaFalhaOuSemServidor()
        IniciaConcentrador()
        Dim tela As New JalroDor.Principal()
        Dim mensagem = FechaMensagem()
        ' Dropping the first byte and appending 5E still gives 94 bytes, but the hash changes, so
        ' the server returns an empty list.
        Le(tela, PlacaHex.Substring(2) & "5E")
        Assert.Equal("Numero Serial não encontrado!", mensagem.Result)
        ' A CNPJ the server gives no token for: the failed request has its own message.
        Config("CNPJ", "98765432000110")
        tela = New JalroDor.Principal()
        mensagem = FechaMensagem()
        Le(tela, PlacaHex)
        Assert.Equal("Erro na consulta da placa no servidor!", mensagem.Result)
        IniciaConcentrador(noAr:=False)
        tela = New JalroDor.Principal()
        mensagem = FechaMensagem()
        Le(tela, PlacaHex)
        Assert.Equal("Não foi possível conectar ao servidor!", mensagem.Result)
        ' None of the three failures typed anything.
        Assert.DoesNotContain("DigitaDado", LeLog())
    End Sub

    <Fact>
    Public Sub J14_AreaDeTrabalhoRemotaDigitaPorSendString()
        IniciaConcentrador()
        ' A running process named mstsc makes the form type through SendString, which the log
        ' marks with MSTSC.
        Processos("mstsc", 1)
        Le(New JalroDor.Principal(), PlacaHex)
        Assert.Contains("DigitaDado - MSTSC - SN0001", LeLog())
    End Sub
End Class
