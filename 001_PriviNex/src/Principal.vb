Imports System.Diagnostics
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports IWshRuntimeLibrary
Imports WinSCP

Public Class Principal
    ''' <summary>
    ''' The installed versions come from Release.txt in each program's folder, and the server
    ''' versions come from the copy downloaded into its Atualizacao folder. If an installed
    ''' Release.txt is missing, the installed version stays empty, so any server version differs
    ''' from it and a download follows.
    ''' </summary>
    Private VersaoLeitorAtual As String = ""
    Private VersaoBiometriaAtual As String = ""
    Private VersaoLeitorFTP As String = ""
    Private VersaoBiometriaFTP As String = ""
    Private Arquivo As String = ""

    'FTP
    Private URL As String = "ftp.updates.example"
    Private Usuario As String = "ftp_user@updates.example"
    Private Senha As String = "<FTP_PASSWORD>"

    Private files() As String
    ''' <summary>
    ''' Set in the constructor when each program's executables exist. The download step clears the
    ''' flag when the server version matches, so the later extract and Release.txt steps only act on
    ''' programs that changed.
    ''' </summary>
    Private AtualizaLeitorQRCode As Boolean
    Private AtualizaAppBiometria As Boolean

    ''' <summary>
    ''' The WinINet call reports whether the machine has an internet connection; the flags it writes
    ''' into Description are ignored.
    ''' </summary>
    <DllImport("wininet.dll", EntryPoint:="InternetGetConnectedState")>
    Private Shared Function InternetGetConnectedState(<Out> ByRef Description As Integer,
                                                      ByVal ReservedValue As Integer) As Boolean
    End Function

    Public Sub New()
        InitializeComponent()
        AtualizaLeitorQRCode = File.Exists("C:\JalroDor\JalroDor.exe")
        AtualizaAppBiometria = (File.Exists("C:\Zalbedor_Biometria\Zalbedor_Biometria\ZALBEDOR_Biometria.exe") AndAlso File.Exists("C:\Zalbedor_Biometria\Zalbedor_BiometriaSelfHost\SelfHost_WebApi.exe"))

        ' Running copies are killed before any update so the extraction can overwrite their
        ' executables. The programs are started again near the end of the constructor.
        If AtualizaLeitorQRCode Then FechaPrograma("JalroDor")
        If AtualizaAppBiometria Then
            FechaPrograma("ZALBEDOR_Biometria")
            FechaPrograma("SelfHost_WebApi")
        End If

        ' Runs on every start, with or without a connection.
        CriaAtalhoInicializacao()

        ' Without a connection the form is never shown and the whole update is skipped, but the
        ' programs are still started below.
        If CheckNet() Then
            Show()

            BarraProgresso.Maximum = 100
            BarraProgresso.Value = 0

            If AtualizaLeitorQRCode AndAlso File.Exists("C:\JalroDor\Release.txt") Then VersaoLeitorAtual = RetornaVersao("C:\JalroDor\Release.txt")
            If AtualizaAppBiometria AndAlso File.Exists("C:\Zalbedor_Biometria\Release.txt") Then VersaoBiometriaAtual = RetornaVersao("C:\Zalbedor_Biometria\Release.txt")

            ' True when at least one program downloaded a new zip. By then the flag of any
            ' up-to-date program has been cleared, so only changed programs are extracted.
            If BaixaArquivoFTP() Then
                AtualizaBarraProgresso(0, "Atualizando arquivos... Aguarde!")

                If AtualizaLeitorQRCode Then DescompactarLeitor()
                If AtualizaAppBiometria Then DescompactarBiometria()
            Else
                AtualizaBarraProgresso(0)
            End If

            'Move arquivo de Release pra pasta principal
            If AtualizaLeitorQRCode Then MoveArquivoRelease("JalroDor")
            If AtualizaAppBiometria Then MoveArquivoRelease("ZALBEDOR_Biometria")

            AtualizaBarraProgresso(BarraProgresso.Value, "Iniciando programas...")
        End If

        'Inicia os programas
        Try
            ' Starts whichever executables exist, whether or not they were updated. An
            ' ArgumentException while starting is swallowed so the close timer still starts.
            If File.Exists("C:\JalroDor\JalroDor.exe") Then IniciaProgramaLeitor()
            If File.Exists("C:\Zalbedor_Biometria\Zalbedor_BiometriaSelfHost\SelfHost_WebApi.exe") Then IniciaProgramaBiometria()
        Catch ex As ArgumentException
        End Try

        TimerClose.Start()
    End Sub

    Private Function BaixaArquivoFTP() As Boolean
        Dim Atualizar As Boolean = False
        Try
            ' Old downloads are cleared first, so a Release.txt or zip left by an earlier run
            ' can't be read as this run's download.
            If AtualizaLeitorQRCode Then DeletaArquivos("C:\JalroDor\Atualizacao\")
            If AtualizaAppBiometria Then DeletaArquivos("C:\ZALBEDOR_Biometria\Atualizacao\")

            Dim sessionOptions = New SessionOptions With {.Protocol = Protocol.Ftp,
                                                          .HostName = URL,
                                                          .UserName = Usuario,
                                                          .Password = Senha}

            AtualizaBarraProgresso(0, "Verificando versões...")
            Using session = New Session
                Try
                    ' If the session can't be opened, nothing is downloaded and no update happens.
                    session.Open(sessionOptions)
                Catch
                    Return False
                End Try

                Dim transferOptions = New TransferOptions With {.TransferMode = WinSCP.TransferMode.Binary}

                If AtualizaLeitorQRCode Then Atualizar = DownloadFTP_Leitor(session, transferOptions)
                ' The download call comes before Or, so it runs whatever the reader result was.
                ' The function returns True if either program downloaded a zip.
                If AtualizaAppBiometria Then Atualizar = DownloadFTP_Biometria(session, transferOptions) Or Atualizar
            End Using

            Return Atualizar
        Catch ex As ArgumentException
            ' A malformed Release.txt surfaces here, because ArgumentOutOfRangeException from
            ' RetornaVersao derives from ArgumentException; it counts as no update.
            Return False
        Catch ex As SessionException
            ' A failed transfer leaves no new Release.txt behind, so the installed version stays and
            ' the next start tries again.
            If File.Exists("C:\JalroDor\Atualizacao\Release.txt") Then File.Delete("C:\JalroDor\Atualizacao\Release.txt")
            If File.Exists("C:\ZALBEDOR_Biometria\Atualizacao\Release.txt") Then File.Delete("C:\ZALBEDOR_Biometria\Atualizacao\Release.txt")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the installed Release.txt with the downloaded one. Any IO error is ignored, leaving
    ''' the old file in place.
    ''' </summary>
    Private Sub MoveArquivoRelease(ByVal Pasta As String)
        Try
            If File.Exists("C:\" & Pasta & "\Atualizacao\Release.txt") Then
                If File.Exists("C:\" & Pasta & "\Release.txt") Then File.Delete("C:\" & Pasta & "\Release.txt")
                File.Move("C:\" & Pasta & "\Atualizacao\Release.txt", "C:\" & Pasta & "\Release.txt")
            End If
        Catch
        End Try
    End Sub

    'Cria atalho adicionando o programa a inicialização
    Private Sub CriaAtalhoInicializacao()
        Try
            Dim wsh As New WshShell
            Dim local As String = Environment.GetFolderPath(Environment.SpecialFolder.Startup)
            ' An existing shortcut is left unchanged, so the shortcut is only created once per
            ' user Startup folder.
            If Not File.Exists(local & "\" & Application.ProductName & ".lnk") Then
                Dim shortcut = CType(wsh.CreateShortcut(local & "\" &
                                                        Application.ProductName & ".lnk"), IWshShortcut)
                shortcut.TargetPath = Application.ExecutablePath
                shortcut.WorkingDirectory = Application.StartupPath
                shortcut.Save()
            End If
        Catch ex As Exception
            MsgBox("Erro ao criar atalho:" & Environment.NewLine & ex.Message)
        End Try

    End Sub

    Private Function RetornaVersao(ByVal txt As String) As String
        Dim linhas As String() = File.ReadAllLines(txt)
        ' Example: "1.23" trims to length 4 and returns "1.23", while "1.2.3 build" returns
        ' "1.2.3". A first line shorter than five characters that isn't four after trimming makes
        ' Substring throw. An empty file makes linhas(0) throw.
        If Trim(linhas(0)).Length = 4 Then
            Return linhas(0).Substring(0, 4)
        End If

        Return linhas(0).Substring(0, 5)
    End Function

    Private Sub DescompactarLeitor()
        Dim extractPath As String = "C:\JalroDor\"
        ' The zip name is built from the server version, e.g. "1.23" gives
        ' ZALBEDOR_Leitor_1.23.zip, the same name DownloadFTP_Leitor fetched.
        Using archive As ZipArchive = ZipFile.OpenRead("C:\JalroDor\Atualizacao\ZALBEDOR_Leitor_" & VersaoLeitorFTP & ".zip")
            For Each entry As ZipArchiveEntry In archive.Entries
                Dim destinationPath As String = Path.GetFullPath(Path.Combine(extractPath, entry.FullName))
                ' An entry ending in PriviNex.exe is written to the program root as
                ' PriviNex_Update.exe instead of to its own path.
                If destinationPath.EndsWith("PriviNex.exe", StringComparison.Ordinal) Then
                    entry.ExtractToFile("C:\JalroDor\PriviNex_Update.exe", True)
                ElseIf Not destinationPath.EndsWith(Path.DirectorySeparatorChar.ToString(), StringComparison.Ordinal) Then
                    ' GetFullPath resolves "..", so an entry such as "..\x.dll" lands outside
                    ' C:\JalroDor\, fails this test and is skipped.
                    If destinationPath.StartsWith(extractPath, StringComparison.Ordinal) Then
                        Directory.CreateDirectory(Path.GetDirectoryName(destinationPath))
                        entry.ExtractToFile(destinationPath, True)
                    End If
                End If
            Next
        End Using
    End Sub

    Private Sub DescompactarBiometria()
        Dim extractPath As String = "C:\ZALBEDOR_Biometria\"
        ' Same extraction as the reader, but with no renamed entry.
        Using archive As ZipArchive = ZipFile.OpenRead("C:\ZALBEDOR_Biometria\Atualizacao\ZALBEDOR_Biometria_" & VersaoBiometriaFTP & ".zip")
            For Each entry As ZipArchiveEntry In archive.Entries
                Dim destinationPath As String = Path.GetFullPath(Path.Combine(extractPath, entry.FullName))
                If Not destinationPath.EndsWith(Path.DirectorySeparatorChar.ToString(), StringComparison.Ordinal) Then
                    If destinationPath.StartsWith(extractPath, StringComparison.Ordinal) Then
                        Directory.CreateDirectory(Path.GetDirectoryName(destinationPath))
                        entry.ExtractToFile(destinationPath, True)
                    End If
                End If
            Next
        End Using
    End Sub

    Private Sub FechaPrograma(ByVal Programa As String)
        ' The name has no ".exe". If nothing is running, the array is empty and nothing is killed.
        Dim prs() As Process = Process.GetProcessesByName(Programa)
        For Each pr As Process In prs
            pr.Kill()
        Next pr
    End Sub

    Private Sub IniciaProgramaLeitor()
        Dim start As New ProcessStartInfo("C:\JalroDor\JalroDor.exe") With {.WorkingDirectory = "C:\JalroDor"}
        Process.Start(start)
    End Sub

    Private Sub IniciaProgramaBiometria()
        Dim start As New ProcessStartInfo("C:\Zalbedor_Biometria\Zalbedor_BiometriaSelfHost\SelfHost_WebApi.exe") With {.WorkingDirectory = "C:\Zalbedor_Biometria\Zalbedor_BiometriaSelfHost"}
        Process.Start(start)
    End Sub

    Private Function CheckNet() As Boolean
        Dim desc As Integer
        Return InternetGetConnectedState(desc, 0)
    End Function

    Private Sub AtualizaBarraProgresso(ByVal Progresso As Integer, Optional ByVal Mensagem As String = "")
        ' An empty message keeps the current status text, so callers can move the bar without
        ' changing the label.
        If Mensagem <> "" Then lbStatus.Text = Mensagem

        BarraProgresso.Value = Progresso
        ' All the work runs on the UI thread inside the constructor, so DoEvents is what lets the
        ' label and bar repaint.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Pasta must end with a backslash. GetDirectoryName("C:\JalroDor\Atualizacao\") gives the
    ''' folder itself, and file names are re-appended to Pasta. Only top-level files are deleted,
    ''' never subfolders.
    ''' </summary>
    Private Sub DeletaArquivos(ByVal Pasta As String)
        If Directory.Exists(Path.GetDirectoryName(Pasta)) Then
            files = Directory.GetFiles(Path.GetDirectoryName(Pasta))
            For Each Arq As String In files
                Arquivo = Path.GetFileName(Arq)
                File.Delete(Pasta & Arquivo)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Check throws SessionException on a failed transfer. BaixaArquivoFTP catches it and removes
    ''' the partial Release.txt.
    ''' </summary>
    Private Function DownloadFTP_Leitor(ByRef session As Session, ByRef transferOptions As TransferOptions) As Boolean
        Dim transferResult = session.GetFiles(
                "/JalroDor/Release.txt", "C:\JalroDor\Atualizacao\", False,
                transferOptions)
        transferResult.Check()

        VersaoLeitorFTP = RetornaVersao("C:\JalroDor\Atualizacao\Release.txt")
        ' Example: installed "1.22" against server "1.23" downloads the zip and returns True.
        ' Equal versions clear AtualizaLeitorQRCode, so the reader is neither extracted nor gets
        ' its Release.txt moved.
        If VersaoLeitorFTP <> VersaoLeitorAtual Then
            AtualizaBarraProgresso(0, "Baixando versão " & VersaoLeitorFTP & "...")
            transferResult = session.GetFiles(
                "/JalroDor/ZALBEDOR_Leitor_" & VersaoLeitorFTP & ".zip", "C:\JalroDor\Atualizacao\", False,
                transferOptions)
            transferResult.Check()

            Return True
        Else
            AtualizaLeitorQRCode = False
            Return False
        End If
    End Function

    Private Function DownloadFTP_Biometria(ByRef session As Session, ByRef transferOptions As TransferOptions) As Boolean
        Dim transferResult = session.GetFiles(
                "/ZALBEDOR_Biometria/Release.txt", "C:\ZALBEDOR_Biometria\Atualizacao\", False,
                transferOptions)
        transferResult.Check()

        VersaoBiometriaFTP = RetornaVersao("C:\ZALBEDOR_Biometria\Atualizacao\Release.txt")
        ' This mirrors the reader logic: a differing version downloads the zip, and a matching one
        ' clears AtualizaAppBiometria.
        If VersaoBiometriaFTP <> VersaoBiometriaAtual Then
            AtualizaBarraProgresso(0, "Baixando versão " & VersaoBiometriaFTP & "...")
            transferResult = session.GetFiles(
                "/ZALBEDOR_Biometria/ZALBEDOR_Biometria_" & VersaoBiometriaFTP & ".zip", "C:\ZALBEDOR_Biometria\Atualizacao\", False,
                transferOptions)
            transferResult.Check()

            Return True
        Else
            AtualizaAppBiometria = False
            Return False
        End If
    End Function

    Private Sub TimerClose_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerClose.Tick
        ' After the form closes, every process named PriviNex is killed, which includes this
        ' program if it runs under that name.
        Me.Close()

        Dim prs() As Process = Process.GetProcessesByName("PriviNex")
        For Each pr As Process In prs
            pr.Kill()
        Next pr
    End Sub

End Class
