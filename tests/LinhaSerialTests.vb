' The scanner's serial line: a socat pty pair, one end linked as a port JalroDor lists, the other
' written as the scanner would.
Public Class LinhaSerialTests
    Inherits Teste

    Private ReadOnly Linhas As New List(Of Process)
    Private ReadOnly Portas As New List(Of String)

    Public Overrides Sub Dispose()
        ' sLeitura is Shared, so bytes left over from a read would carry into the next test.
        JalroDor.FuncoesPortaCOM.sLeitura = ""
        MyBase.Dispose()
        For Each linha In Linhas
            linha.Kill()
            linha.WaitForExit()
        Next
        ' A killed socat leaves its links behind.
        For Each porta In Portas
            ' The scanner's link lies in the test folder, which the base Dispose already deletes,
            ' so only the /dev links are listed here.
            File.Delete(porta)
        Next
    End Sub

    ' Links one end as /dev/<porta>; gives the path of the scanner's end.
    Private Function AbreLinha(ByVal porta As String) As String
        Dim scanner = Path.Combine(Pasta, "scanner-" & porta)
        Portas.Add("/dev/" & porta)
        ' raw with echo=0 passes bytes unchanged, and nothing written to one end comes back to it.
        Linhas.Add(Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=/dev/" & porta & " pty,raw,echo=0,link=" & scanner) With {.UseShellExecute = False}))
        ' socat creates its links after it starts, so the test waits until both exist.
        Assert.True(Espera(Function() File.Exists("/dev/" & porta) AndAlso File.Exists(scanner)))
        Return scanner
    End Function

    Private Function Conecta() As JalroDor.Principal
        Dim tela As New JalroDor.Principal()
        ' Showing the form opens the port; the status label only reaches "Conectado" some time
        ' later, so the test waits for it.
        tela.Show()
        Assert.True(Espera(Function() tela.lbStatusLeitor.Text = "Conectado"))
        Return tela
    End Function

    Private Shared Sub Escreve(ByVal scanner As String, ByVal bytes As Byte())
        ' Bytes written to the scanner's end arrive at the /dev end, where FuncoesPortaCOM's
        ' thread reads them.
        Using linha As New FileStream(scanner, FileMode.Open, FileAccess.Write)
            linha.Write(bytes, 0, bytes.Length)
        End Using
    End Sub

    <Fact>
    Public Sub J5_AbrePortaSalvaETentaDeNovoComUmClique()
        ' ttyUSB0 exists, but the settings name ttyUSB1, which does not exist yet, so the form
        ' ends up "Desconectado". Once ttyUSB1 is linked, one click shows "Conectando
        ' novamente..." at once and then connects.
        AbreLinha("ttyUSB0")
        IniciaConcentrador(noAr:=False)
        Config("PortaSerial", "/dev/ttyUSB1")
        Dim tela As New JalroDor.Principal()
        Assert.True(Espera(Function() tela.lbStatusLeitor.Text = "Desconectado"))
        AbreLinha("ttyUSB1")
        Chama(tela, "PictureBox1_Click", Nothing, EventArgs.Empty)
        Assert.Equal("Conectando novamente...", tela.lbStatusLeitor.Text)
        Assert.True(Espera(Function() tela.lbStatusLeitor.Text = "Conectado"))
    End Sub

    <Fact>
    Public Sub J8_CodigoCurtoDigitadoECaracterProibidoDescartado()
        Dim scanner = AbreLinha("ttyUSB0")
        IniciaConcentrador(noAr:=False)
        Config("PortaSerial", "/dev/ttyUSB0")
        Conecta()
        ' "ABC123" plus CR is a short code and is typed as it is. "AB(1" is logged decoded by
        ' HexToString and then flagged for its special character.
        Escreve(scanner, Text.Encoding.ASCII.GetBytes("ABC123" & vbCr))
        Assert.True(Espera(Function() LeLog().Contains("DigitaDado - For Each - ABC123")))
        Escreve(scanner, Text.Encoding.ASCII.GetBytes("AB(1" & vbCr))
        Assert.True(Espera(Function() LeLog().Contains("DigitaDado - Encontrou Caracter Especial")))
        Assert.Contains("HexToString - AB(1", LeLog())
    End Sub

    <Fact>
    Public Sub J9_BandejaComLeitorEServidorConectados()
        Dim scanner = AbreLinha("ttyUSB0")
        IniciaConcentrador()
        Config("PortaSerial", "/dev/ttyUSB0")
        Dim tela = Conecta()
        ' With both the reader and the server connected, the form hides itself to the tray; a
        ' double-click on the tray icon shows it again.
        Assert.True(Espera(Function() Not tela.Visible))
        Chama(tela, "NotifyIcon1_MouseDoubleClick", Nothing, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
        Assert.True(tela.Visible)
    End Sub

    <Fact>
    Public Sub J7_PlacaLidaNaLinhaChegaAoConcentrador()
        Dim scanner = AbreLinha("ttyUSB0")
        IniciaConcentrador()
        Config("PortaSerial", "/dev/ttyUSB0")
        Conecta()
        ' The same bytes as PlacaHex, written raw to the line, go through the read thread's hex
        ' conversion and come back as SN0001.
        Escreve(scanner, Enumerable.Range(0, 94).Select(Function(b) CByte(b)).ToArray())
        Assert.True(Espera(Function() LeLog().Contains("DigitaDado - For Each - SN0001")))
    End Sub
End Class
