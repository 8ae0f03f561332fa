' PriviNex runs in the test's folder, with JalroDor installed there: "C:\JalroDor\X" is a file of that
' name. Mono looks for C:\JalroDor\JalroDor.exe as /JalroDor/JalroDor.exe before it starts it from
' C:\JalroDor, so /JalroDor points at the folder, and "C:" in it at /.
Public Class PriviNexTests
    Inherits Teste

    Private Ftp As Process

    Public Sub New()
        For Each arquivo In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory).Where(Function(a) a.EndsWith(".dll") OrElse a.Contains("JalroDor.exe"))
            File.Copy(arquivo, Path.Combine(Pasta, Path.GetFileName(arquivo)))
        Next
        File.Copy("JalroDor.exe", "C:\JalroDor\JalroDor.exe")
        File.Copy("JalroDor.exe.config", "C:\JalroDor\JalroDor.exe.config")
        File.WriteAllText("C:\JalroDor\Release.txt", "3.2.8")
        Process.Start("ln", "-sfn / C:").WaitForExit()
        Process.Start("ln", "-sfn " & Pasta & " /JalroDor").WaitForExit()
    End Sub

    Public Overrides Sub Dispose()
        If Ftp IsNot Nothing Then Ftp.Kill() : Ftp.WaitForExit()
        Process.Start("pkill", "-f JalroDor\.exe$").WaitForExit()
        File.Delete("/JalroDor")
        File.Delete("/Zalbedor_Biometria")
        File.Delete("C:")
        MyBase.Dispose()
    End Sub

    ' The FTP server of Principal.vb on this machine, serving version 3.2.9 with its zip.
    Private Sub IniciaFtp()
        Dim raiz = Directory.CreateDirectory(Path.Combine(Pasta, "ftp", "JalroDor")).FullName
        File.WriteAllText(Path.Combine(raiz, "Release.txt"), "3.2.9")
        Using zip = Compression.ZipFile.Open(Path.Combine(raiz, "ZALBEDOR_Leitor_3.2.9.zip"), Compression.ZipArchiveMode.Create)
            Using escrita As New StreamWriter(zip.CreateEntry("PriviNex.exe").Open())
                escrita.Write("PriviNex 3.2.9")
            End Using
        End Using
        Ftp = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p 21 -u ftp_user@updates.example -P ""<FTP_PASSWORD>"" -d " & Path.GetDirectoryName(raiz)) With {.UseShellExecute = False})
        EsperaServidor(21)
    End Sub

    <Fact>
    Public Sub P1_FechaLeitorCriaAtalhoEMostraProgresso()
        Dim leitorAberto = Processos("JalroDor", 1)(0)
        Dim tela As New PriviNex.Principal()
        Assert.True(leitorAberto.WaitForExit(5000))
        Assert.Contains("TargetPath=", File.ReadAllText(Environment.GetFolderPath(Environment.SpecialFolder.Startup) & "\PriviNex.lnk"))
        Assert.True(tela.Visible)
    End Sub

    <Fact>
    Public Sub P2_MesmaVersaoNaoBaixaOZip()
        File.WriteAllText("C:\JalroDor\Release.txt", "3.2.9")
        IniciaFtp()
        ' The biometrics programs installed at the same version as the server's: the self-host, closed
        ' at the start, is started again (a script that leaves a file, found through /Zalbedor_Biometria).
        File.WriteAllText("C:\Zalbedor_Biometria\Zalbedor_Biometria\ZALBEDOR_Biometria.exe", "")
        File.WriteAllText("C:\Zalbedor_Biometria\Zalbedor_BiometriaSelfHost\SelfHost_WebApi.exe", "")
        File.WriteAllText("C:\Zalbedor_Biometria\Release.txt", "1.0.5")
        File.WriteAllText(Directory.CreateDirectory(Path.Combine(Pasta, "ftp", "ZALBEDOR_Biometria")).FullName & "/Release.txt", "1.0.5")
        Dim selfHost = Directory.CreateDirectory(Path.Combine(Pasta, "Zalbedor_BiometriaSelfHost")).FullName
        File.WriteAllText(selfHost & "/SelfHost_WebApi.exe", "#!/bin/sh" & vbLf & "touch iniciado" & vbLf)
        Process.Start("chmod", "+x " & selfHost & "/SelfHost_WebApi.exe").WaitForExit()
        Process.Start("ln", "-sfn " & Pasta & " /Zalbedor_Biometria").WaitForExit()
        Dim tela As New PriviNex.Principal()
        Assert.Equal("3.2.9", File.ReadAllText("C:\JalroDor\Atualizacao\Release.txt"))
        Assert.False(File.Exists("C:\JalroDor\Atualizacao\ZALBEDOR_Leitor_3.2.9.zip"))
        Assert.False(File.Exists("C:\ZALBEDOR_Biometria\Atualizacao\ZALBEDOR_Biometria_1.0.5.zip"))
        Assert.True(Espera(Function() File.Exists(selfHost & "/iniciado")))
    End Sub

    <Fact>
    Public Sub P3_NovaVersaoEBaixadaEAplicada()
        IniciaFtp()
        Dim tela As New PriviNex.Principal()
        Assert.True(File.Exists("C:\JalroDor\Atualizacao\ZALBEDOR_Leitor_3.2.9.zip"))
        Assert.Equal("PriviNex 3.2.9", File.ReadAllText("C:\JalroDor\PriviNex_Update.exe"))
        Assert.Equal("3.2.9", File.ReadAllText("C:\JalroDor\Release.txt"))
        Assert.False(File.Exists("C:\JalroDor\Atualizacao\Release.txt"))
    End Sub

    <Fact>
    Public Sub P4_SemServidorOuSemZipIniciaOLeitorEFecha()
        ' Mono names the started program after its runtime, so it is found by its command line.
        Dim leitorIniciado = Function()
                                 Dim busca = Process.Start("pgrep", "-f JalroDor\.exe$")
                                 busca.WaitForExit()
                                 Return busca.ExitCode = 0
                             End Function
        Dim tela As New PriviNex.Principal()
        Assert.Equal("3.2.8", File.ReadAllText("C:\JalroDor\Release.txt"))
        Assert.True(Espera(leitorIniciado))
        Assert.True(Espera(Function() tela.IsDisposed))
        ' A new version whose zip is missing on the server: nothing is updated, the reader still starts.
        Process.Start("pkill", "-f JalroDor\.exe$").WaitForExit()
        IniciaFtp()
        File.Delete(Path.Combine(Pasta, "ftp", "JalroDor", "ZALBEDOR_Leitor_3.2.9.zip"))
        tela = New PriviNex.Principal()
        Assert.True(Espera(leitorIniciado))
        Assert.Equal("3.2.8", File.ReadAllText("C:\JalroDor\Release.txt"))
        Assert.False(File.Exists("C:\JalroDor\Atualizacao\Release.txt"))
    End Sub
End Class
