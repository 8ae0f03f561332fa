' Runs a tray-style WinForms reader that listens on a serial port and collects incoming bytes as
' hex text. A read of a recognised length is treated as a board code; otherwise, after a quiet
' period, the read is treated as plain text, and either result is typed into the active window.
' Board codes are hashed with MD5 and looked up on a remote server: a token is fetched with the
' saved CNPJ, then the hash is posted and the first returned serial number is typed. Settings live
' in the application configuration, are loaded in the constructor and only take effect after the
' restart that saving triggers. Serial data reaches the form through a hidden RichTextBox whose
' TextChanged event fills the buffer, while Timer1 opens the port, TimerClear flushes unrecognised
' text, and TimerHide and TimerClose handle deferred hiding and closing.
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports System.IO


Public Class Principal

    ''' <summary>
    ''' Built once from configuration when the form is created, so a changed server URL is only used
    ''' after the restart that btnSalvar_Click and AtualizaConfiguracao perform. Every lookup and
    ''' the connection test append their endpoint name to this base.
    ''' </summary>
    Private Uri As String = System.Configuration.ConfigurationSettings.AppSettings.Get("URLConcentrador") + "/api/placa/"
    Private UriToken As String = System.Configuration.ConfigurationSettings.AppSettings.Get("URLConcentrador") + "/api/token"
    ''' <summary>
    ''' Scratch text shared by the HexToString callers and TimerClear_Tick; it is reset to empty
    ''' after each flush.
    ''' </summary>
    Private sRetorno As String = ""
    Private sHash As String = ""
    ''' <summary>
    ''' Set whenever Timer1 is started; Timer1_Tick only tries to open the port while it is True,
    ''' and then clears it.
    ''' </summary>
    Private IniciouTimer As Boolean = False
    ''' <summary>
    ''' Kept in step with the reader label by StatusConexaoLeitor; AbrePortaCOM does nothing while
    ''' it is True.
    ''' </summary>
    Private IsPortOpen As Boolean = False
    Private PortaCOM As New FuncoesPortaCOM
    ''' <summary>
    ''' Replaced in CriaRichText; PortaCOM writes received data into it, which is how incoming bytes
    ''' reach RtbLeituraCom_TextChanged.
    ''' </summary>
    Private rtbLeituraCOM As New RichTextBox()
    ''' <summary>
    ''' Hex digits of the current read, two per byte, accumulated across TextChanged events until a
    ''' length is recognised or TimerClear flushes it.
    ''' </summary>
    Private sStringHexa As String = ""
    ''' <summary>
    ''' True while the taller layout with the settings fields is shown.
    ''' </summary>
    Private EscondeConfiguracoes As Boolean = False
    Private objDigita As New DigitacaoDados()
    Private Windows7ouInferior As Boolean = False
    ''' <summary>
    ''' Set when the buffer length matched a board code, so TimerClear_Tick does not also type the
    ''' same read as text.
    ''' </summary>
    Private QRCodeEncontrado As Boolean = False

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        PortaCOM.SetPortNameValues(cbPorta)
        ' The combo lists are filled before CarregaParametros assigns saved SelectedIndex values
        ' to them.
        PortaCOM.SetParityValues(cbParity)
        PortaCOM.SetStopBitValues(cbStopBits)
        CarregaParametros()
        VerificaProgramasAbertos()
        VerificaArquivosParaAtualizacao()
        DeletaAtalhoInicializacao()
        AjustaTamanhoTela(500, 234)
        CriaRichText()
        ' Updates the server label at startup; the result is not otherwise used here.
        TestaConexaoConcentrador()
        ' The checks run in order and the first missing setting wins: CNPJ, then port, then server
        ' URL. Only when all three are present is Timer1 started to open the port.
        If Not txtCNPJ.MaskCompleted Then
            lbMensagem.Text = "Cadastre seu CNPJ no campo abaixo e salve"
            AjustaTamanhoTela(500, 265)
            txtCNPJ.Width = 337
            btnSalvar.Top = 202
            StatusConexaoLeitor(False)
        ElseIf cbPorta.Text = "" Then
            lbMensagem.Text = "Selecione a Porta Serial"
            ' Opens the settings layout so the missing value can be entered.
            pbConfiguracoes_Click(Nothing, Nothing)
            StatusConexaoLeitor(False)
        ElseIf txtUrlConcentrador.Text = "" Then
            lbMensagem.Text = "Cadastre a URL do Servidor Concentrador"
            pbConfiguracoes_Click(Nothing, Nothing)
            StatusConexaoLeitor(False)
            StatusConexaoConcentrador(False)
        Else
            sRetorno = ""
            If cbPorta.Items.Count > 0 Then
                Timer1.Start()
                IniciouTimer = True
            Else
                StatusConexaoLeitor(False)
                lbStatusLeitor.Text = "Não encontrado Porta COM"
            End If
        End If
    End Sub

    Private Sub Principal_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AtualizaConfiguracao()
    End Sub

    ''' <summary>
    ''' Removes a startup-folder shortcut named after the product, if one exists; any file error is
    ''' ignored.
    ''' </summary>
    Private Sub DeletaAtalhoInicializacao()
        Try
            Dim sStartFolder As String

            sStartFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Startup)
            If System.IO.File.Exists(sStartFolder + "\" + Application.ProductName + ".lnk") Then
                System.IO.File.Delete(sStartFolder + "\" + Application.ProductName + ".lnk")
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The box stays hidden; it only receives data as PortaCOM.DisplayWindow, and its TextChanged
    ''' handler is the entry point for every read.
    ''' </summary>
    Private Sub CriaRichText()
        rtbLeituraCOM = New RichTextBox()
        rtbLeituraCOM.Name = "rtbLeituraCOM"
        rtbLeituraCOM.Visible = False
        AddHandler rtbLeituraCOM.TextChanged, AddressOf RtbLeituraCom_TextChanged
        Me.Controls.Add(rtbLeituraCOM)
    End Sub

    Private Sub AbrePortaCOM()
        If Not IsPortOpen Then
            PortaCOM.Parity = cbParity.Text
            PortaCOM.StopBits = cbStopBits.Text
            PortaCOM.DataBits = cbDataBits.Text
            PortaCOM.BaudRate = cbBaudRate.Text
            ' The port name comes from the saved configuration rather than the combo text; the two
            ' only differ until the app restarts after saving.
            PortaCOM.PortName = System.Configuration.ConfigurationSettings.AppSettings.Get("PortaSerial")
            ' Hex mode makes received bytes arrive as hex digit pairs, which every length check
            ' and hex conversion below relies on.
            PortaCOM.CurrentTransmissionType = FuncoesPortaCOM.TransmissionType.Hex
            PortaCOM.DisplayWindow = rtbLeituraCOM
            If PortaCOM.OpenPort() Then
                StatusConexaoLeitor(True)
            Else
                StatusConexaoLeitor(False)
            End If
        End If
    End Sub

    Public Sub FechaPortaCOM()
        PortaCOM.ClosePort()
        StatusConexaoLeitor(False)
    End Sub

    ''' <summary>
    ''' Runs each time PortaCOM writes to the hidden box. It starts TimerClear so that a read which
    ''' never reaches a recognised length is flushed as text once data stops. It also starts Timer1
    ''' so that a closed port is reopened.
    ''' </summary>
    Private Sub RtbLeituraCom_TextChanged(sender As Object, e As EventArgs)
        QRCodeEncontrado = False
        Timer1.Start()
        TimerClear.Start()
        IniciouTimer = True

        If Not rtbLeituraCOM.Text = "" Then
            ' FuncoesPortaCOM.sLeitura holds the latest chunk; it is appended here and emptied at
            ' the end of the handler, so each chunk is counted once.
            sStringHexa += FuncoesPortaCOM.sLeitura
            AdicionaLog("Hexadecimal - " + sStringHexa)

            '<------------------------NÚMERO SERIAL - Placa Nova------------------------------->
            If sStringHexa.Length = 188 OrElse sStringHexa.Length = 190 OrElse sStringHexa.Length = 192 OrElse sStringHexa.Length = 194 OrElse sStringHexa.Length = 196 OrElse sStringHexa.Length = 198 OrElse sStringHexa.Length = 200 Then
                QRCodeEncontrado = True
                ' A trailing carriage return and line feed are dropped before hashing. For
                ' example, a 192-digit buffer ending in 0D0A passes its first 188 digits, and one
                ' ending only in 0D passes 190.
                If Possui_0D0A(sStringHexa) Then
                    AdicionaLog("QRCode Novo - Hexadecimal - 0D0A")
                    DecodificaPlaca(Mid(sStringHexa, 1, sStringHexa.Length - 4))
                ElseIf Possui_0D(sStringHexa) Then
                    AdicionaLog("QRCode Novo - Hexadecimal - 0D")
                    DecodificaPlaca(Mid(sStringHexa, 1, sStringHexa.Length - 2))
                Else
                    DecodificaPlaca(sStringHexa)
                End If
                '<------------------------NÚMERO SERIAL - Placa Velha------------------------------->
            ElseIf sStringHexa.Length = 564 OrElse sStringHexa.Length = 566 OrElse sStringHexa.Length = 568 Then
                QRCodeEncontrado = True
                If Possui_0D0A(sStringHexa) Then
                    AdicionaLog("QRCode Velho - Hexadecimal - 0D0A")
                    DecodificaPlaca(Mid(sStringHexa, 1, sStringHexa.Length - 4))
                ElseIf Possui_0D(sStringHexa) Then
                    AdicionaLog("QRCode Velho - Hexadecimal - 0D")
                    DecodificaPlaca(Mid(sStringHexa, 1, sStringHexa.Length - 2))
                Else
                    DecodificaPlaca(sStringHexa)
                End If
            End If
            FuncoesPortaCOM.sLeitura = ""
        End If
    End Sub

    ''' <summary>
    ''' Turns the hex back into raw bytes, hashes them and asks the server for the matching serial
    ''' number, typing it if found. Every failure, including the exceptions thrown by
    ''' ConsultaConcentrador, ends in a message box instead.
    ''' </summary>
    Private Sub DecodificaPlaca(sHex As String)
        Dim bArray As Byte() = PortaCOM.HexToByte(sHex)
        Dim sNumeroSerial As String = ""

        AdicionaLog("DecodificaPlaca - " + sHex)
        sHash = GeraHash(bArray)

        AdicionaLog("HASH - " + sHash)
        Try
            ' The connection is tested before each lookup, which also refreshes the server label.
            If TestaConexaoConcentrador() = True Then
                sNumeroSerial = ConsultaConcentrador(sHash)
                If sNumeroSerial = "" Then
                    MsgBox("Numero Serial não encontrado!")
                Else

                    DigitaDado(sNumeroSerial)
                End If
            Else
                MsgBox("Não foi possível conectar ao servidor!")
            End If
        Catch
            MsgBox("Erro na consulta da placa no servidor!")
        End Try

        ' Cleared whatever the outcome, so the next read starts from an empty buffer.
        sStringHexa = ""
    End Sub

    ''' <summary>
    ''' Gets a token for the CNPJ typed in the form, then posts CNPJ, hash and token as JSON.
    ''' Returns the serial number of the first board in the returned array, or an empty string when
    ''' the array is empty.
    ''' </summary>
    Private Function ConsultaConcentrador(pmHash As String) As String
        Dim sRetornoJson As String
        Dim objConsulta As New ObjConsultaNumeroSerial()

        objConsulta.Cnpj = txtCNPJ.Text
        objConsulta.Hash = pmHash

        Dim sToken As String = GetToken(objConsulta.Cnpj)

        ' GetToken returns Nothing on any failure, which lands in the Else branch below.
        If sToken IsNot Nothing Then
            objConsulta.Token = sToken
            Dim client = New System.Net.WebClient

            Try

                client.Headers("content-type") = "application/json"

                Dim objBytes As Byte()
                Dim sJsonBytes As Byte() = System.Text.Encoding.Default.GetBytes(JsonConvert.SerializeObject(objConsulta))
                objBytes = client.UploadData(Uri + "ConsultaNumeroSerialPorHash", "post", sJsonBytes)
                sRetornoJson = System.Text.Encoding.UTF8.GetString(objBytes)

                Dim lstPlacas As List(Of RetornoConcentrador)
                lstPlacas = JsonConvert.DeserializeObject(Of RetornoConcentrador())(sRetornoJson).ToList
                client.Dispose()

                If lstPlacas.Count > 0 Then
                    Return lstPlacas.Item(0).NumeroSerial
                Else
                    Return ""
                End If
            Catch ex As System.Net.WebException
                If (ex.Response IsNot Nothing) Then
                    Dim reader = New IO.StreamReader(ex.Response.GetResponseStream())
                    sRetornoJson = reader.ReadToEnd
                    ex.Response.Close()
                End If
                ' This failure, and the token one below, goes on to DecodificaPlaca's catch, which
                ' shows the error box, so no error text is typed as a serial number.
                Throw New Exception("Erro ao tentar consultar o Numero de Serial", ex)
            End Try
        Else
            Throw New Exception("Não foi gerado Token")
        End If
    End Function

    ''' <summary>
    ''' Posts the CNPJ with a password as JSON to the token endpoint and returns the Token field of
    ''' the reply; any exception is written to the console and turned into Nothing.
    ''' </summary>
    Private Function GetToken(cnpj As String) As String
        Dim oPayload As New EntidadeConcentradorPlacas()
        oPayload.CNPJ = cnpj
        oPayload.Senha = "SENHA_AQUI"
        Dim client = New System.Net.WebClient
        Try
            client.Headers("content-type") = "application/json"

            Dim objBytes As Byte()
            Dim sJsonBytes As Byte() = System.Text.Encoding.Default.GetBytes(JsonConvert.SerializeObject(oPayload))
            objBytes = client.UploadData(UriToken, "post", sJsonBytes)
            Dim res As String = System.Text.Encoding.Default.GetString(objBytes)
            client.Dispose()

            Dim myToken As Token = JsonConvert.DeserializeObject(Of Token)(res)
            Return myToken.Token
        Catch ex As Exception
            Console.WriteLine(ex.Message())
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' MD5 of the raw bytes, written as the upper-case hex of each byte in turn; this text is what
    ''' the server lookup receives.
    ''' </summary>
    Private Function GeraHash(pmBinario As Byte()) As String
        Dim md5 As System.Security.Cryptography.MD5CryptoServiceProvider = New System.Security.Cryptography.MD5CryptoServiceProvider()
        Dim md5Bytes() As Byte = md5.ComputeHash(pmBinario)
        Dim Cadeia As String = ""
        For Each X As Byte In md5Bytes
            Cadeia += Hex(X)
        Next
        Return Cadeia

    End Function

    ''' <summary>
    ''' Setting the minimum size as well stops the window from being shrunk below the current
    ''' layout.
    ''' </summary>
    Private Sub AjustaTamanhoTela(ByVal Largura As Integer, ByVal Altura As Integer)
        Me.Size = New System.Drawing.Size(Largura, Altura)
        Me.MinimumSize = New System.Drawing.Size(Largura, Altura)
    End Sub

    ''' <summary>
    ''' Types a value into the active window followed by a carriage return, but only when every
    ''' character passes the allowed-character check; otherwise only a log line is written.
    ''' </summary>
    Private Sub DigitaDado(sValor As String)
        If VerificaSeNaoTemCaracterEspecial(sValor) Then
            ' When a process named mstsc is running, the text goes through objDigita.SendString;
            ' otherwise each character is mapped with DigitacaoDados.Tecla and sent with SendKeys.
            Dim processList As Process() = Process.GetProcessesByName("mstsc")
            If processList.Count > 0 Then
                AdicionaLog("DigitaDado - MSTSC - " + sValor)
                objDigita.SendString(sValor)
            Else
                AdicionaLog("DigitaDado - For Each - " + sValor)

                For Each c As Char In sValor
                    SendKeys.Send(DigitacaoDados.Tecla(c))
                Next
            End If

            SendKeys.Send(vbCr)
        Else
            AdicionaLog("DigitaDado - Encontrou Caracter Especial")
        End If


    End Sub

    Private Sub StatusConexaoLeitor(bConectado As Boolean)
        If bConectado Then
            lbStatusLeitor.Text = "Conectado"
            lbStatusLeitor.BackColor = Color.GreenYellow
            IsPortOpen = True
        Else
            IsPortOpen = False
            lbStatusLeitor.Text = "Desconectado"
            lbStatusLeitor.BackColor = Color.LightCoral
        End If
    End Sub

    Private Sub StatusConexaoConcentrador(bConectado As Boolean)
        If bConectado Then
            lbStatusServidor.Text = "Conectado"
            lbStatusServidor.BackColor = Color.GreenYellow
        Else
            lbStatusServidor.Text = "Desconectado"
            lbStatusServidor.BackColor = Color.LightCoral
        End If
    End Sub

    ''' <summary>
    ''' Marks the server as disconnected first, so the label stays red when the test fails and turns
    ''' green only on success.
    ''' </summary>
    Private Function TestaConexaoConcentrador() As Boolean
        StatusConexaoConcentrador(False)
        If TestaConexao() Then
            StatusConexaoConcentrador(True)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the hex two digits at a time and turns each pair into the character with that code;
    ''' for example, "4142" becomes "AB".
    ''' </summary>
    Private Function HexToString(sHex) As String
        HexToString = ""
        For i = 0 To sHex.Length - 1 Step 2
            Dim itemp As String = sHex.Substring(i, 2)
            HexToString += Convert.ToChar(Convert.ToUInt32(itemp, 16)).ToString
        Next

        AdicionaLog("HexToString - " + HexToString)

    End Function

    Private Function ValidaPlaca(ByVal sHex As String) As Boolean
        AdicionaLog("ValidaPlaca")

        sRetorno = HexToString(sHex)

        Dim Carac() As Char = sRetorno.ToCharArray()
        Return (IsNumeric(Carac(0)) = False AndAlso IsNumeric(Carac(1)) = False AndAlso IsNumeric(Carac(2)) = False AndAlso IsNumeric(Carac(3)) = True AndAlso IsNumeric(Carac(4)) = False AndAlso IsNumeric(Carac(5)) = True AndAlso IsNumeric(Carac(6)) = True)
    End Function

    Private Function ValidaRenavam(ByVal sHex As String) As Boolean
        AdicionaLog("ValidaRenavam")

        sRetorno = HexToString(sHex)

        ValidaRenavam = IsNumeric(sRetorno) AndAlso Mid(sRetorno, 1, 4) > 1800 AndAlso Mid(sRetorno, 1, 4) < 3000
    End Function

    Private Function ValidaLote(ByVal sHex As String) As Boolean
        AdicionaLog("ValidaLote")

        Dim i As Integer

        sRetorno = HexToString(sHex)

        For i = 0 To sRetorno.Length - 1
            If Char.IsLetter(sRetorno.Chars(i)) = False AndAlso Char.IsNumber(sRetorno.Chars(i)) = False Then
                Return False
            End If
        Next i

        Return True
    End Function

    Private Function ValidaChassi(ByVal sHex As String) As Boolean
        AdicionaLog("ValidaChassi")
        sRetorno = HexToString(sHex)
        Return Not sRetorno.Substring(1, 1) = "0" AndAlso Not sRetorno.Contains(" ") AndAlso Not sRetorno.Contains("I") AndAlso Not sRetorno.Contains("O") AndAlso Not sRetorno.Contains("Q") AndAlso IsNumeric(sRetorno.Trim.Substring(13, 4)) AndAlso Not sRetorno.Substring(9, 1) = "U" AndAlso Not sRetorno.Substring(9, 1) = "Z"
    End Function

    ''' <summary>
    ''' Any exception from the GET on the testaconexao endpoint, such as a network error or an error
    ''' status, counts as no connection.
    ''' </summary>
    Private Function TestaConexao() As Boolean
        Dim clienteWeb As New System.Net.WebClient
        Try
            clienteWeb.DownloadData(Uri & "testaconexao")
            clienteWeb.Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends a time-stamped line to LogDoLeitor.txt in the program folder, but only while log
    ''' generation is ticked; the file is opened and closed on every call.
    ''' </summary>
    Private Sub AdicionaLog(Texto As String)

        If cbGeraLog.Checked Then
            Dim fsOutput As StreamWriter = File.AppendText(Application.StartupPath + "\LogDoLeitor.txt")
            fsOutput.WriteLine(DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") + " -   " + Texto)
            fsOutput.Close()
        End If

    End Sub

    ''' <summary>
    ''' True when the whole value is made of the listed letters, accented letters, digits, space and
    ''' punctuation. Because of the anchors and *, an empty string passes, while any other
    ''' character, such as a tab, makes it fail.
    ''' </summary>
    Private Function VerificaSeNaoTemCaracterEspecial(valor As String) As Boolean
        Dim PatternProibiuCaracterEspecial As Text.RegularExpressions.Regex
        PatternProibiuCaracterEspecial = New Text.RegularExpressions.Regex("^[A-Za-záàâãéèêíïóôõöúçñÁÀÂÃÉÈÍÏÓÔÕÖÚÇÑ0-9 !*'""%`´^~<>;:@&=+|_$\-,\/?\\#.\[\]]*$")
        Return PatternProibiuCaracterEspecial.IsMatch(valor)
    End Function

    ''' <summary>
    ''' Runs on Load. When the saved server URL contains one particular old address, it is replaced
    ''' by a fixed new one and saved, and the application restarts so the Uri fields are rebuilt.
    ''' </summary>
    Private Sub AtualizaConfiguracao()
        ManutençãoDoAPPConfig.LimpaConfig()
        If txtUrlConcentrador.Text.Contains("http://servidor-antigo.example:8462") Then

            txtUrlConcentrador.Text = "https://servidor-central.example"
            SalvaParametros()
            Application.Restart()
        End If
    End Sub

    Private Sub VerificaProgramasAbertos()

        ' The process list includes this instance, so a count above 1 means another copy is
        ' running.
        If cbPermiteExecutarNovamente.Checked = False Then
            Dim processList As Process() = Process.GetProcessesByName("JalroDor")
            If processList.Count > 1 Then

                MsgBox("O programa já está aberto", MsgBoxStyle.Information)

                ' Closing is left to TimerClose, whose tick comes after the constructor returns
                ' and the message loop runs.
                TimerClose.Enabled = True
                Exit Sub
            End If
            Threading.Thread.Sleep(500)
        End If

    End Sub

    ''' <summary>
    ''' Applies staged update files at startup: a newer Release.txt replaces the old one, and a
    ''' staged update executable replaces the current one after running copies of that program are
    ''' killed. Errors are ignored so startup continues.
    ''' </summary>
    Private Sub VerificaArquivosParaAtualizacao()

        Try
            If System.IO.File.Exists("C:\JalroDor\Atualizacao\Release.txt") Then
                If System.IO.File.Exists("C:\JalroDor\Release.txt") Then System.IO.File.Delete("C:\JalroDor\Release.txt")
                System.IO.File.Move("C:\JalroDor\Atualizacao\Release.txt", "C:\JalroDor\Release.txt")
            End If
        Catch
        End Try

        Try
            If System.IO.File.Exists("C:\JalroDor\PriviNex_Update.exe") Then
                ' Pauses before and after killing the processes so they can exit and release the
                ' file before it is deleted and replaced.
                Threading.Thread.Sleep(2000)

                Dim processList As Process() = Process.GetProcessesByName("PriviNex")
                For Each proc In processList
                    proc.Kill()
                Next
                Threading.Thread.Sleep(1000)

                If System.IO.File.Exists("C:\JalroDor\PriviNex.exe") Then System.IO.File.Delete("C:\JalroDor\PriviNex.exe")
                System.IO.File.Move("C:\JalroDor\PriviNex_Update.exe", "C:\JalroDor\PriviNex.exe")
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Mid is 1-based, so starting at Length-1 with length 2 takes the last two hex digits; for
    ''' example, "41420D" gives "0D".
    ''' </summary>
    Private Function Possui_0D(ByVal leitura As String)
        Return Mid(leitura, leitura.Length - 1, 2) = "0D"
    End Function

    ''' <summary>
    ''' Takes the last four digits the same way, so a buffer ending in 0D0A is matched.
    ''' </summary>
    Private Function Possui_0D0A(ByVal leitura As String)
        Return Mid(leitura, leitura.Length - 3, 4) = "0D0A"
    End Function

    ''' <summary>
    ''' The combo boxes other than the port are saved as selected indexes, not text, and
    ''' CarregaParametros reads them back into SelectedIndex; check boxes are stored as Sim or Não.
    ''' </summary>
    Private Sub SalvaParametros()
        'CNPJ
        ManutençãoDoAPPConfig.CriaOuAlteraAPPConfig("CNPJ", txtCNPJ.Text)

        'Timer
        ManutençãoDoAPPConfig.CriaOuAlteraAPPConfig("TempoTimer", txtTimer.Text)

        'PortaSerial
        ManutençãoDoAPPConfig.CriaOuAlteraAPPConfig("PortaSerial", cbPorta.Text)

        'Parity
        ManutençãoDoAPPConfig.CriaOuAlteraAPPConfig("Parity", cbParity.SelectedIndex)

        'BaudRate
        ManutençãoDoAPPConfig.CriaOuAlteraAPPConfig("BaudRate", cbBaudRate.SelectedIndex)

        'DataBits
        ManutençãoDoAPPConfig.CriaOuAlteraAPPConfig("DataBits", cbDataBits.SelectedIndex)

        'StopBits
        ManutençãoDoAPPConfig.CriaOuAlteraAPPConfig("StopBits", cbStopBits.SelectedIndex)

        'URLConcentrador
        ManutençãoDoAPPConfig.CriaOuAlteraAPPConfig("URLConcentrador", txtUrlConcentrador.Text)

        'Gera Log
        ManutençãoDoAPPConfig.CriaOuAlteraAPPConfig("GeraLog", If(cbGeraLog.Checked, "Sim", "Não"))

        'Permite Executar Novamente
        ManutençãoDoAPPConfig.CriaOuAlteraAPPConfig("PermiteExecutarNovamente", If(cbPermiteExecutarNovamente.Checked, "Sim", "Não"))
    End Sub

    Private Sub CarregaParametros()
        txtCNPJ.Text = System.Configuration.ConfigurationSettings.AppSettings.Get("CNPJ")
        txtTimer.Text = System.Configuration.ConfigurationSettings.AppSettings.Get("TempoTimer")
        cbPorta.Text = System.Configuration.ConfigurationSettings.AppSettings.Get("PortaSerial")
        cbParity.SelectedIndex = System.Configuration.ConfigurationSettings.AppSettings.Get("Parity")
        cbBaudRate.SelectedIndex = System.Configuration.ConfigurationSettings.AppSettings.Get("BaudRate")
        cbDataBits.SelectedIndex = System.Configuration.ConfigurationSettings.AppSettings.Get("DataBits")
        cbStopBits.SelectedIndex = System.Configuration.ConfigurationSettings.AppSettings.Get("StopBits")
        txtUrlConcentrador.Text = System.Configuration.ConfigurationSettings.AppSettings.Get("URLConcentrador")
        cbGeraLog.Checked = System.Configuration.ConfigurationSettings.AppSettings.Get("GeraLog") = "Sim"
        cbPermiteExecutarNovamente.Checked = System.Configuration.ConfigurationSettings.AppSettings.Get("PermiteExecutarNovamente") = "Sim"
        ' Timer1.Interval is in milliseconds; an empty or zero value keeps the interval the timer
        ' already has.
        If Not txtTimer.Text = "" AndAlso Not txtTimer.Text = "0" Then Timer1.Interval = txtTimer.Text
    End Sub

    Private Sub Principal_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        ' Releases the serial port when the form closes.
        FechaPortaCOM()
    End Sub

    Private Sub NotifyIcon1_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        Show()
    End Sub

    ''' <summary>
    ''' When both reader and server show connected, the form goes to the tray. With only the server
    ''' down it retests the connection, and with the port closed it queues a new open through
    ''' Timer1.
    ''' </summary>
    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click

        If IsPortOpen Then
            ' The label text serves as the server connection state here and in TimerHide_Tick.
            If lbStatusServidor.Text = "Conectado" Then
                Me.Hide()
                NotifyIcon1.ShowBalloonTip(50)
            Else
                TestaConexaoConcentrador()
            End If
        Else
            lbStatusLeitor.Text = "Conectando novamente..."
            lbStatusLeitor.BackColor = SystemColors.Control
            Timer1.Start()
            IniciouTimer = True

        End If
    End Sub

    Private Sub btnSalvar_Click(sender As Object, e As EventArgs) Handles btnSalvar.Click

        SalvaParametros()
        MsgBox("Alteração salva. O aplicativo será reiniciado.", MsgBoxStyle.Information)
        ' Restarting is what makes the saved settings take effect, since configuration is read
        ' when the form is built.
        Application.Restart()

    End Sub

    Private Sub pbConfiguracoes_Click(sender As Object, e As EventArgs) Handles pbConfiguracoes.Click
        ' Toggles between the compact height and the taller one that shows the settings fields.
        If EscondeConfiguracoes Then
            AjustaTamanhoTela(500, 234)
            EscondeConfiguracoes = False
        Else
            AjustaTamanhoTela(500, 390)
            EscondeConfiguracoes = True
        End If

    End Sub

    ''' <summary>
    ''' Works as a one-shot: it stops itself, and opens the port only when it was started through a
    ''' path that set IniciouTimer.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Stop()
        Timer1.Enabled = False
        If IniciouTimer Then
            If Not IsPortOpen Then
                AbrePortaCOM()
            End If
        End If
        IniciouTimer = False
    End Sub

    Private Sub TimerHide_Tick(sender As Object, e As EventArgs) Handles TimerHide.Tick

        TimerHide.Stop()
        TimerHide.Enabled = False

        ' Hides to the tray only when both labels show connected.
        If lbStatusServidor.Text = "Conectado" AndAlso lbStatusLeitor.Text = "Conectado" Then
            Me.Hide()
            NotifyIcon1.ShowBalloonTip(50)
        End If
    End Sub

    ''' <summary>
    ''' Runs once TimerClear's interval passes; if the buffer holds data that was not recognised as
    ''' a board code, it is typed as text. For example, "41420D" ends in 0D but not 0A0D, so "4142"
    ''' is converted to "AB" and typed.
    ''' </summary>
    Private Sub TimerClear_Tick(sender As Object, e As EventArgs) Handles TimerClear.Tick
        AdicionaLog("TimerClear_Tick")

        TimerClear.Stop()
        TimerClear.Enabled = False

        If QRCodeEncontrado = False AndAlso Not sStringHexa = "" Then

            If Mid(sStringHexa, sStringHexa.Length - 1, 2) = "0D" AndAlso Not sStringHexa.EndsWith("0A0D") Then
                sRetorno = HexToString(Mid(sStringHexa, 1, sStringHexa.Length - 2))
            ElseIf Mid(sStringHexa, sStringHexa.Length - 3, 4) = "0A0D" OrElse Mid(sStringHexa, sStringHexa.Length - 3, 4) = "0D0A" Then
                sRetorno = HexToString(Mid(sStringHexa, 1, sStringHexa.Length - 4))
            Else
                sRetorno = HexToString(sStringHexa)
            End If

            DigitaDado(sRetorno)

        End If

        ' State is reset in every case so the next read starts clean.
        QRCodeEncontrado = False
        sRetorno = ""
        sStringHexa = ""
    End Sub

    ''' <summary>
    ''' Disables itself before closing, so Close is only called once.
    ''' </summary>
    Private Sub TimerClose_Tick(sender As Object, e As EventArgs) Handles TimerClose.Tick
        TimerClose.Enabled = False
        Me.Close()
    End Sub

End Class
