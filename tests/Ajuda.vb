<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' What the tests share: the settings file put back before each test, private members reached by
' name, a message loop that runs until a condition holds, and message boxes closed from aside.
Public MustInherit Class Teste
    Implements IDisposable

    Private Shared ReadOnly ConfigOriginal As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JalroDor.exe.config"))

    Private Concentrador As Process
    Private ReadOnly Copias As New List(Of Process)
    ' Each test runs in a folder of its own, where the programs' Windows paths fall (shared/NOTES.md).
    Protected ReadOnly Pasta As String = Path.Combine(Path.GetTempPath(), "teste-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly PastaAnterior As String = Environment.CurrentDirectory

    Public Sub New()
        File.WriteAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, ConfigOriginal)
        JalroDor.ManutençãoDoAPPConfig.LimpaConfig()
        File.Delete(Log)
        Directory.CreateDirectory(Pasta)
        Environment.CurrentDirectory = Pasta
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        If Concentrador IsNot Nothing Then Concentrador.Kill() : Concentrador.WaitForExit()
        For Each copia In Copias.Where(Function(c) Not c.HasExited)
            copia.Kill()
        Next
        Environment.CurrentDirectory = PastaAnterior
        Directory.Delete(Pasta, True)
    End Sub

    ' The concentrador stand-in on a free port, with the plate of PlacaHex registered as SN0001, and
    ' JalroDor's settings pointing at it (or at a port where nothing answers), with the log on.
    Public Sub IniciaConcentrador(Optional ByVal noAr As Boolean = True)
        Dim livre As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        livre.Start()
        Dim porta = CType(livre.LocalEndpoint, Net.IPEndPoint).Port
        livre.Stop()
        Dim dados = Path.Combine(Pasta, "placas.txt")
        File.WriteAllText(dados, "12,345,678/0001-90;SENHA_AQUI;ACA717E5BB62BFDD5BBFDED78C8987A;SN0001")
        Config("CNPJ", "12345678000190", "PortaSerial", "/dev/ttyUSB9", "GeraLog", "Sim", "URLConcentrador", "http://127.0.0.1:" & porta)
        If Not noAr Then Return
        Concentrador = Process.Start(New ProcessStartInfo("mono", "Concentrador.exe " & porta & " " & dados) With {.UseShellExecute = False, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
        EsperaServidor(porta)
    End Sub

    ' Waits until a server listens on that port of this machine.
    Public Shared Sub EsperaServidor(ByVal porta As Integer)
        Assert.True(Espera(Function()
                               Try
                                   Using New Net.Sockets.TcpClient("127.0.0.1", porta)
                                   End Using
                                   Return True
                               Catch ex As Net.Sockets.SocketException
                                   Return False
                               End Try
                           End Function))
    End Sub

    ' Starts running processes named nome (copies of /bin/sleep), ended with the test.
    Public Function Processos(ByVal nome As String, ByVal quantos As Integer) As Process()
        File.Copy("/bin/sleep", Path.Combine(Pasta, nome), True)
        Dim novos = Enumerable.Range(1, quantos).Select(Function(i) Process.Start(Path.Combine(Pasta, nome), "60")).ToArray()
        Copias.AddRange(novos)
        Return novos
    End Function

    ' A plate QR code of 94 bytes (0 to 93), whose hash is registered by IniciaConcentrador.
    Public Shared ReadOnly PlacaHex As String = String.Concat(Enumerable.Range(0, 94).Select(Function(b) b.ToString("X2")))

    ' Hands hex text to the form as FuncoesPortaCOM does with what the port reads.
    Public Shared Sub Le(ByVal tela As JalroDor.Principal, ByVal hex As String)
        JalroDor.FuncoesPortaCOM.sLeitura &= hex
        CType(Campo(tela, "rtbLeituraCOM"), RichTextBox).AppendText(hex)
    End Sub

    Public Shared Function LeLog() As String
        Return If(File.Exists(Log), File.ReadAllText(Log), "")
    End Function

    Public Shared Sub Config(ParamArray pares As String())
        For i = 0 To pares.Length - 1 Step 2
            JalroDor.ManutençãoDoAPPConfig.CriaOuAlteraAPPConfig(pares(i), pares(i + 1))
        Next
    End Sub

    Public Shared Function Campo(ByVal obj As Object, ByVal nome As String) As Object
        Return obj.GetType().GetField(nome, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase).GetValue(obj)
    End Function

    Public Shared Function Chama(ByVal obj As Object, ByVal nome As String, ParamArray args As Object()) As Object
        Return obj.GetType().GetMethod(nome, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(obj, args)
    End Function

    ' Runs the message loop until the condition holds or the seconds run out.
    Public Shared Function Espera(ByVal condicao As Func(Of Boolean), Optional ByVal segundos As Double = 10) As Boolean
        Dim fim = DateTime.Now.AddSeconds(segundos)
        Do Until condicao()
            If DateTime.Now > fim Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    ' Closes the next message box that opens, from another thread, and gives its text.
    Public Shared Function FechaMensagem() As Tasks.Task(Of String)
        Return Tasks.Task.Run(Function()
                                  Dim fim = DateTime.Now.AddSeconds(20)
                                  Do While DateTime.Now < fim
                                      Try
                                          For Each f As Form In Application.OpenForms
                                              If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                                                  f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
                                                  Return CStr(Campo(f, "msgbox_text"))
                                              End If
                                          Next
                                      Catch ex As InvalidOperationException
                                      End Try
                                      Thread.Sleep(50)
                                  Loop
                                  Return Nothing
                              End Function)
    End Function

    Public Shared ReadOnly Property Log As String
        Get
            Return Application.StartupPath + "\LogDoLeitor.txt"
        End Get
    End Property
End Class
