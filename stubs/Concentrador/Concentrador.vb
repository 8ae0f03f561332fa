' Stand-in for the concentrador, the REST service that JalroDor asks for plate serial numbers; the real
' one can't be had here. It serves only what JalroDor calls, on 127.0.0.1:
'   mono Concentrador.exe PORT DATA_FILE
' Each line of DATA_FILE is CNPJ;Senha;Hash;NumeroSerial, the CNPJ as JalroDor sends it (with its mask).
Module Concentrador
    Private Placas As New List(Of String())
    ' Token issued -> CNPJ it was issued for
    Private Tokens As New Dictionary(Of String, String)

    Sub Main(ByVal args As String())
        For Each linha In File.ReadAllLines(args(1))
            If linha.Trim() <> "" Then Placas.Add(linha.Split(";"c))
        Next
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Concentrador em http://127.0.0.1:" & args(0))
        Do
            Dim contexto = listener.GetContext()
            Try
                Responde(contexto)
            Finally
                contexto.Response.Close()
            End Try
        Loop
    End Sub

    Private Sub Responde(ByVal contexto As HttpListenerContext)
        Dim caminho = contexto.Request.Url.AbsolutePath.ToLowerInvariant()
        If caminho = "/api/placa/testaconexao" Then Return
        If contexto.Request.HttpMethod <> "POST" Then
            contexto.Response.StatusCode = 404
            Return
        End If
        Dim pedido As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Using leitor As New StreamReader(contexto.Request.InputStream)
            JsonConvert.PopulateObject(leitor.ReadToEnd(), pedido)
        End Using
        Dim cnpj = If(pedido.ContainsKey("CNPJ"), pedido("CNPJ"), "")

        Select Case caminho
            Case "/api/token"
                If Placas.Any(Function(p) p(0) = cnpj AndAlso p(1) = pedido("Senha")) Then
                    Dim token = Guid.NewGuid().ToString("N")
                    Tokens(token) = cnpj
                    Escreve(contexto, New With {.Token = token})
                Else
                    contexto.Response.StatusCode = 401
                End If
            Case "/api/placa/consultanumeroserialporhash"
                Dim token = If(pedido("Token"), "")
                If Not Tokens.ContainsKey(token) OrElse Tokens(token) <> cnpj Then
                    contexto.Response.StatusCode = 401
                Else
                    Escreve(contexto, Placas.Where(Function(p) p(0) = cnpj AndAlso p(2) = pedido("Hash")) _
                                            .Select(Function(p) New With {.NumeroSerial = p(3)}))
                End If
            Case Else
                contexto.Response.StatusCode = 404
        End Select
    End Sub

    Private Sub Escreve(ByVal contexto As HttpListenerContext, ByVal corpo As Object)
        Dim bytes = Text.Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(corpo))
        contexto.Response.ContentType = "application/json"
        contexto.Response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub
End Module
