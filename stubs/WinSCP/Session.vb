' Stand-in for WinSCP's .NET assembly, which only drives WinSCP.exe, a Windows program: the members
' PriviNex calls, doing the transfers over FTP with the framework's FtpWebRequest.
Imports System.IO
Imports System.Net

Public Enum Protocol
    Ftp
End Enum

Public Enum TransferMode
    Binary
End Enum

Public Class SessionOptions
    Public Property Protocol As Protocol
    Public Property HostName As String
    Public Property UserName As String
    Public Property Password As String
End Class

Public Class TransferOptions
    Public Property TransferMode As TransferMode
End Class

Public Class SessionException
    Inherits Exception

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class

Public Class TransferOperationResult
    Friend Property Erro As Exception

    Public Sub Check()
        If Erro IsNot Nothing Then Throw Erro
    End Sub
End Class

Public Class Session
    Implements IDisposable

    Private Opcoes As SessionOptions

    ' Logs in and lists the root folder; throws when the server or the login fails.
    Public Sub Open(ByVal sessionOptions As SessionOptions)
        Opcoes = sessionOptions
        Pedido("/", WebRequestMethods.Ftp.ListDirectory).GetResponse().Close()
    End Sub

    ' Downloads the remote file into localPath, a folder path ending in its separator; Check throws a
    ' failed transfer as a SessionException.
    Public Function GetFiles(ByVal remotePath As String, ByVal localPath As String, ByVal remove As Boolean, ByVal options As TransferOptions) As TransferOperationResult
        Dim resultado As New TransferOperationResult
        Try
            Dim ftp = Pedido(remotePath, WebRequestMethods.Ftp.DownloadFile)
            ftp.UseBinary = options.TransferMode = TransferMode.Binary
            Using resposta = ftp.GetResponse(), origem = resposta.GetResponseStream(), destino = File.Create(localPath & Path.GetFileName(remotePath))
                origem.CopyTo(destino)
            End Using
        Catch ex As Exception
            resultado.Erro = New SessionException(ex.Message, ex)
        End Try
        Return resultado
    End Function

    Private Function Pedido(ByVal caminho As String, ByVal metodo As String) As FtpWebRequest
        Dim ftp = CType(WebRequest.Create("ftp://" & Opcoes.HostName & caminho), FtpWebRequest)
        ftp.Credentials = New NetworkCredential(Opcoes.UserName, Opcoes.Password)
        ftp.Method = metodo
        Return ftp
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
