' Stand-in for the outside services that ValviZa calls, served over plain HTTP on 127.0.0.1:80
' (setup.sh puts TLS in front of it on 443 with socat and points the names at 127.0.0.1):
'   POST /WSVersao.asmx   version service, SOAP 1.1: VersaoExe and Login (also as ...Async)
'   GET  /Downs/...       updates site: files of <dados>/Downs; X.rar is packed from folder X
'   POST /Mail/Enviar     mail API: keeps each JSON body in <dados>/emails
'   POST /base/           UploadCare: keeps the file in <dados>/uploads under a new id
' Usage: mono Servidor.exe <dados> [prefix]
Module Servidor
    Private Dados As String

    Sub Main(ByVal args() As String)
        Dados = Path.GetFullPath(args(0))
        Dim vOuvinte As New HttpListener()
        vOuvinte.Prefixes.Add(If(args.Length > 1, args(1), "http://*:80/"))
        vOuvinte.Start()
        Console.WriteLine("Servidor: " & Dados)
        Do
            Dim vContexto = vOuvinte.GetContext()
            Threading.Tasks.Task.Run(Sub() Trata(vContexto))
        Loop
    End Sub

    ''' <summary>Each request on its own task, so one that never ends its body holds up no other.</summary>
    Private Sub Trata(ByVal vContexto As HttpListenerContext)
        Try
            Atende(vContexto)
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            Responde(vContexto, 500, "text/plain", ex.Message)
        End Try
    End Sub

    Private Sub Atende(ByVal vContexto As HttpListenerContext)
        Dim vPedido = vContexto.Request
        Dim vCaminho As String = vPedido.Url.AbsolutePath
        Console.WriteLine(vPedido.HttpMethod & " " & vPedido.Url.ToString())
        Dim vCorpo As Byte()
        Using vMemoria As New MemoryStream()
            vPedido.InputStream.CopyTo(vMemoria)
            vCorpo = vMemoria.ToArray()
        End Using

        If vCaminho.EndsWith("/WSVersao.asmx", StringComparison.OrdinalIgnoreCase) Then
            Responde(vContexto, 200, "text/xml; charset=utf-8", Soap(Encoding.UTF8.GetString(vCorpo)))
        ElseIf vCaminho.StartsWith("/Downs/", StringComparison.OrdinalIgnoreCase) Then
            Dim vArquivo As String = Path.Combine(Dados, Uri.UnescapeDataString(vCaminho.Substring(1)))
            Dim vPasta As String = Path.ChangeExtension(vArquivo, Nothing)
            If File.Exists(vArquivo) Then
                Responde(vContexto, 200, "application/octet-stream", File.ReadAllBytes(vArquivo))
            ElseIf vArquivo.EndsWith(".rar", StringComparison.OrdinalIgnoreCase) AndAlso Directory.Exists(vPasta) Then
                Responde(vContexto, 200, "application/octet-stream", Rar.Empacota(vPasta))
            Else
                Responde(vContexto, 404, "text/plain", "Não encontrado")
            End If
        ElseIf vCaminho = "/Mail/Enviar" Then
            Guarda("emails", Date.Now.ToString("yyyyMMddHHmmssfff") & "-" & Guid.NewGuid().ToString("N") & ".json", vCorpo)
            Responde(vContexto, 200, "text/plain", "200")
        ElseIf vCaminho = "/base/" Then
            Dim vCampo As String = Nothing
            Dim vId As String = Guid.NewGuid().ToString()
            For Each vParte In Multipart(vCorpo)
                If vParte.Arquivo Then
                    vCampo = vParte.Nome
                    ' Every file part is written under the same vId, so with several file fields
                    ' only the last file is kept, and the reply names only the last field. The
                    ' UPLOADCARE_PUB_KEY field is never checked. Uploadcare's upload API rejects
                    ' an upload without a valid public key and gives each file field its own id.
                    Guarda("uploads", vId, vParte.Conteudo)
                End If
            Next
            If vCampo Is Nothing Then
                Responde(vContexto, 400, "text/plain", "Sem arquivo")
            Else
                Responde(vContexto, 200, "application/json", "{" & Json(vCampo) & ": " & Json(vId) & "}")
            End If
        Else
            Responde(vContexto, 404, "text/plain", "Não encontrado")
        End If
    End Sub

    ''' <summary>Answers VersaoExe and Login, in whatever operation name the client sent.</summary>
    Private Function Soap(ByVal varXml As String) As String
        ' The operation is taken from the first element of the Body, and the SOAPAction header is
        ' ignored, while ASMX services dispatch on that header by default.
        Dim vOperacao As XElement = XDocument.Parse(varXml).Descendants().First(Function(e) e.Name.LocalName = "Body").Elements().First()
        Dim vNome As String = vOperacao.Name.LocalName
        Dim vCampo = Function(varNome As String) CStr(vOperacao.Elements().FirstOrDefault(Function(e) e.Name.LocalName = varNome))
        Dim vResultado As String
        If vNome.StartsWith("VersaoExe") Then
            Dim vArquivo As String = Path.Combine(Dados, "versoes", vCampo("SistemaNome") & ".txt")
            vResultado = If(File.Exists(vArquivo), File.ReadAllText(vArquivo).Trim(), "Err")
        ElseIf vNome.StartsWith("Login") Then
            Dim vLinha As String = String.Join(vbTab, {Date.Now.ToString("s"), vCampo("CNPJ"), vCampo("NTerminal"), vCampo("UsuarioLogin"),
                                                         vCampo("SistemaNome"), vCampo("SistemaVersao"), vCampo("ChaveCripto"), vCampo("vTexto")})
            SyncLock Dados
                File.AppendAllText(Path.Combine(Dados, "logins.txt"), vLinha & vbLf)
            End SyncLock
            vResultado = "OK"
        Else
            ' This reaches the client through Trata as a plain-text 500 with the message, whereas
            ' an ASMX service answers an unknown operation with a soap:Fault envelope.
            Throw New InvalidOperationException("Operação desconhecida: " & vNome)
        End If
        Dim vSoap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
        Dim vTempuri As XNamespace = vOperacao.Name.Namespace
        Return New XDocument(New XElement(vSoap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", vSoap),
            New XElement(vSoap + "Body", New XElement(vTempuri + (vNome & "Response"), New XElement(vTempuri + (vNome & "Result"), vResultado))))).ToString()
    End Function

    Private Class Parte
        Public Nome As String
        Public Arquivo As Boolean
        Public Conteudo As Byte()
    End Class

    ''' <summary>The parts of a multipart/form-data body; the boundary is its first line.</summary>
    Private Function Multipart(ByVal varCorpo As Byte()) As List(Of Parte)
        Dim vLatin1 As Encoding = Encoding.GetEncoding(28591)
        Dim vPartes As New List(Of Parte)
        Dim vTexto As String = vLatin1.GetString(varCorpo)
        Dim vFronteira As String = vTexto.Substring(0, vTexto.IndexOf(vbCrLf))
        For Each vBloco In vTexto.Split({vFronteira}, StringSplitOptions.None).Skip(1)
            Dim vFimCabecalho As Integer = vBloco.IndexOf(vbCrLf & vbCrLf)
            If vFimCabecalho < 0 Then Continue For
            Dim vCabecalho As String = vBloco.Substring(0, vFimCabecalho)
            Dim vNome = RegularExpressions.Regex.Match(vCabecalho, "\bname=""?([^"";\r\n]*)")
            Dim vConteudo As String = vBloco.Substring(vFimCabecalho + 4)
            If vConteudo.EndsWith(vbCrLf) Then vConteudo = vConteudo.Substring(0, vConteudo.Length - 2)
            vPartes.Add(New Parte With {.Nome = vNome.Groups(1).Value, .Arquivo = vCabecalho.Contains("filename="),
                                        .Conteudo = vLatin1.GetBytes(vConteudo)})
        Next
        Return vPartes
    End Function

    Private Sub Guarda(ByVal varPasta As String, ByVal varNome As String, ByVal varDados As Byte())
        Directory.CreateDirectory(Path.Combine(Dados, varPasta))
        File.WriteAllBytes(Path.Combine(Dados, varPasta, varNome), varDados)
    End Sub

    Private Function Json(ByVal varTexto As String) As String
        Return """" & varTexto.Replace("\", "\\").Replace("""", "\""") & """"
    End Function

    Private Sub Responde(ByVal vContexto As HttpListenerContext, ByVal varStatus As Integer, ByVal varTipo As String, ByVal varCorpo As Object)
        Dim vDados As Byte() = If(TypeOf varCorpo Is Byte(), varCorpo, Encoding.UTF8.GetBytes(CStr(varCorpo)))
        vContexto.Response.StatusCode = varStatus
        ' Connection: close, so that no client reuses a connection that the listener later drops.
        vContexto.Response.KeepAlive = False
        vContexto.Response.ContentType = varTipo
        vContexto.Response.ContentLength64 = vDados.Length
        vContexto.Response.OutputStream.Write(vDados, 0, vDados.Length)
        vContexto.Response.Close()
    End Sub
End Module
