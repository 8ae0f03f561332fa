Public Class JalroDorTests
    Inherits Teste

    <Fact>
    Public Sub J1_PrimeiroInicioPedeCnpjPortaEUrl()
        Assert.Equal("Cadastre seu CNPJ no campo abaixo e salve", New JalroDor.Principal().lbMensagem.Text)
        Config("CNPJ", "12345678000190")
        Assert.Equal("Selecione a Porta Serial", New JalroDor.Principal().lbMensagem.Text)
        Config("PortaSerial", "/dev/ttyUSB9")
        Assert.Equal("Cadastre a URL do Servidor Concentrador", New JalroDor.Principal().lbMensagem.Text)
        Config("URLConcentrador", "http://127.0.0.1:9")
        If IO.Ports.SerialPort.GetPortNames().Length = 0 Then Assert.Equal("Não encontrado Porta COM", New JalroDor.Principal().lbStatusLeitor.Text)
    End Sub

    <Fact>
    Public Sub J2_SalvarGravaNoConfigEVoltaNoProximoInicio()
        Dim tela As New JalroDor.Principal()
        tela.txtCNPJ.Text = "12345678000190"
        tela.cbPorta.Text = "/dev/ttyUSB9"
        tela.txtUrlConcentrador.Text = "http://127.0.0.1:9"
        tela.txtTimer.Text = "80"
        tela.cbGeraLog.Checked = True
        Chama(tela, "SalvaParametros")
        Dim config = File.ReadAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        Assert.Contains("<add key=""URLConcentrador"" value=""http://127.0.0.1:9"" />", config)
        Dim nova As New JalroDor.Principal()
        Assert.Equal("12,345,678/0001-90", nova.txtCNPJ.Text)
        Assert.Equal("/dev/ttyUSB9", nova.cbPorta.Text)
        Assert.Equal("http://127.0.0.1:9", nova.txtUrlConcentrador.Text)
        Assert.Equal(80, nova.Timer1.Interval)
        Assert.True(nova.cbGeraLog.Checked)
    End Sub
End Class
