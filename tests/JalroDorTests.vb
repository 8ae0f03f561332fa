''' <summary>
''' Drives JalroDor's main form, Principal, inside the test process. Each test writes settings with
''' Config, builds a new form so its constructor reads them again, and then checks labels, fields,
''' the settings file, the log or files in the test folder. Event handlers are called by name
''' through Chama. Where the program restarts itself, the call fails with a
''' TargetInvocationException that wraps a NotSupportedException, and the tests treat that as the
''' point of restart. A message box is caught by starting FechaMensagem before the action that shows
''' it, because the box is modal and would otherwise block the test.
''' </summary>
Public Class JalroDorTests
    Inherits Teste

    <Fact>
    Public Sub J1_PrimeiroInicioPedeCnpjPortaEUrl()
        ' A fresh settings file has no CNPJ. Each Config below adds one setting, and each new form
        ' then asks for the next missing one, in the order CNPJ, serial port, concentrador URL.
        Assert.Equal("Cadastre seu CNPJ no campo abaixo e salve", New JalroDor.Principal().lbMensagem.Text)
        Config("CNPJ", "12345678000190")
        Assert.Equal("Selecione a Porta Serial", New JalroDor.Principal().lbMensagem.Text)
        Config("PortaSerial", "/dev/ttyUSB9")
        Assert.Equal("Cadastre a URL do Servidor Concentrador", New JalroDor.Principal().lbMensagem.Text)
        Config("URLConcentrador", "http://127.0.0.1:9")
        ' The missing-port status is checked only on a machine with no serial ports at all, since
        ' any attached port would change what the form shows.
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
        ' The capture must start before the click: the modal box blocks Chama until the task
        ' closes it from its own thread.
        Dim mensagem = FechaMensagem()
        ' A test host has no entry assembly, so Application.Restart refuses: that is where it restarts.
        Dim erro = Assert.Throws(Of TargetInvocationException)(Sub() Chama(tela, "btnSalvar_Click", Nothing, EventArgs.Empty))
        Assert.IsType(Of NotSupportedException)(erro.InnerException)
        Assert.Equal("Alteração salva. O aplicativo será reiniciado.", mensagem.Result)
        Dim config = File.ReadAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        Assert.Contains("<add key=""URLConcentrador"" value=""http://127.0.0.1:9"" />", config)
        Dim nova As New JalroDor.Principal()
        ' The CNPJ is saved as 14 digits and comes back masked: "12345678000190" shows as
        ' "12,345,678/0001-90".
        Assert.Equal("12,345,678/0001-90", nova.txtCNPJ.Text)
        Assert.Equal("/dev/ttyUSB9", nova.cbPorta.Text)
        Assert.Equal("http://127.0.0.1:9", nova.txtUrlConcentrador.Text)
        ' The text "80" typed in txtTimer becomes Timer1.Interval 80 on the next start.
        Assert.Equal(80, nova.Timer1.Interval)
        Assert.True(nova.cbGeraLog.Checked)
    End Sub

    <Fact>
    Public Sub J3_UrlAntigaReescritaAoCarregar()
        ' Only Principal_Load rewrites this old URL, and it restarts afterwards, so the settings
        ' file is checked after the expected NotSupportedException.
        Config("URLConcentrador", "http://servidor-antigo.example:8462/api")
        Dim tela As New JalroDor.Principal()
        Dim erro = Assert.Throws(Of TargetInvocationException)(Sub() Chama(tela, "Principal_Load", Nothing, EventArgs.Empty))
        Assert.IsType(Of NotSupportedException)(erro.InnerException)
        Assert.Contains("<add key=""URLConcentrador"" value=""https://servidor-central.example"" />", File.ReadAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile))
    End Sub

    <Fact>
    Public Sub J4_EngrenagemMostraEEscondeConfiguracoes()
        Config("CNPJ", "12345678000190", "PortaSerial", "/dev/ttyUSB9", "URLConcentrador", "http://127.0.0.1:9")
        Dim tela As New JalroDor.Principal()
        ' 234 is the collapsed height and 390 the expanded one; a second click gives 234 again, so
        ' the handler toggles between the two.
        Assert.Equal(234, tela.Height)
        Chama(tela, "pbConfiguracoes_Click", Nothing, EventArgs.Empty)
        Assert.Equal(390, tela.Height)
        Chama(tela, "pbConfiguracoes_Click", Nothing, EventArgs.Empty)
        Assert.Equal(234, tela.Height)
    End Sub

    <Fact>
    Public Sub J10_SegundaCopiaFechaSalvoSePermitido()
        ' Processos starts copies of sleep named JalroDor, so the new form finds the program
        ' already running. It shows its message, and once shown it disposes itself.
        Processos("JalroDor", 2)
        Dim mensagem = FechaMensagem()
        Dim tela As New JalroDor.Principal()
        Assert.Equal("O programa já está aberto", mensagem.Result)
        tela.Show()
        Assert.True(Espera(Function() tela.IsDisposed))
        ' With PermiteExecutarNovamente set to Sim, TimerClose stays off and the form does not
        ' close itself.
        Config("PermiteExecutarNovamente", "Sim")
        Assert.False(New JalroDor.Principal().TimerClose.Enabled)
    End Sub

    <Fact>
    Public Sub J11_AtualizacaoDeixadaPeloPriviNexEAplicada()
        ' These backslash paths are plain file names inside the test folder. The constructor moves
        ' the staged Release.txt into place and puts PriviNex_Update.exe over PriviNex.exe.
        File.WriteAllText("C:\JalroDor\Atualizacao\Release.txt", "3.2.9")
        File.WriteAllText("C:\JalroDor\Release.txt", "3.2.8")
        File.WriteAllText("C:\JalroDor\PriviNex_Update.exe", "novo")
        File.WriteAllText("C:\JalroDor\PriviNex.exe", "antigo")
        Dim tela As New JalroDor.Principal()
        Assert.Equal("3.2.9", File.ReadAllText("C:\JalroDor\Release.txt"))
        Assert.False(File.Exists("C:\JalroDor\Atualizacao\Release.txt"))
        Assert.Equal("novo", File.ReadAllText("C:\JalroDor\PriviNex.exe"))
        Assert.False(File.Exists("C:\JalroDor\PriviNex_Update.exe"))
    End Sub

    <Fact>
    Public Sub J12_LogSoComGeraLog()
        Config("GeraLog", "Sim")
        ' Le hands over hex as the port would. The first Le has GeraLog on and logs the bytes;
        ' after File.Delete, a missing log file proves the second read, with GeraLog off, wrote
        ' nothing.
        Le(New JalroDor.Principal(), "4142")
        Assert.Contains("Hexadecimal - 4142", LeLog())
        File.Delete(Log)
        Config("GeraLog", "Não")
        Le(New JalroDor.Principal(), "4142")
        Assert.False(File.Exists(Log))
    End Sub

    <Fact>
    Public Sub J13_AtalhoAntigoRemovido()
        ' The test creates this startup shortcut, and building the form is enough to delete it.
        Dim atalho = Environment.GetFolderPath(Environment.SpecialFolder.Startup) & "\JalroDor.lnk"
        File.WriteAllText(atalho, "")
        Dim tela As New JalroDor.Principal()
        Assert.False(File.Exists(atalho))
    End Sub
End Class
