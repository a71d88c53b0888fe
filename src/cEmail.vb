' Sends e-mail in two ways: the shared Email_Enviar* functions build a MailMessage and send it
' over SMTP on port 587, while Enviar posts the fields of the instance's cMail as JSON to a web
' service. Each SMTP sender reads its account password from the [Email] section of ValviZa.ini,
' splits ';'-separated recipient and attachment lists, logs failures through cFile.AddLogArqTXT
' and returns False instead of throwing. Libera runs in every Finally block, so attachment files
' and the client are released on success and on failure. Test reads an HTML template and runs it
' through Enviar.
Imports System.Net
Imports System.Net.Mail

Public Class cEmail

    ''' <summary>
    ''' Holds the sender, name, recipient, subject and HTML body that Enviar turns into JSON fields.
    ''' </summary>
    Public vMail As New cMail
    ''' <summary>
    ''' Shared, so one list serves every cEmail instance.
    ''' </summary>
    Public Shared vAnexos As New List(Of cAnexo)

    Public Sub New()
        ' Each new instance replaces the shared list, which empties it for every existing instance
        ' as well.
        vAnexos = New List(Of cAnexo)
    End Sub

    Public Shared Function Confere_Email(vEmail As String) As Boolean
        Try
            Dim vEmail2 As System.Net.Mail.MailAddress = New System.Net.Mail.MailAddress(vEmail)
        Catch
            Return False
        End Try
        Return True
    End Function
    Public Function Adiciona_Anexo(vPath As String) As Boolean

    End Function
    Private Sub Exemplos()


    End Sub

    Public Shared Function Test()
        ' Loads the template from the Email folder under App_Path, read as UTF-8.
        Dim vConteudo = cFile.ReadAll(Funcoes.App_Path & "/Email/RegistroRec.html", System.Text.Encoding.UTF8)
        ' Removes every CR and LF, which joins the lines: "<p>a</p>" + CRLF + "<p>b</p>" becomes
        ' "<p>a</p><p>b</p>".
        Dim vConteudo2 As String = vConteudo.Replace(vbLf, "").Replace(vbCr, "")

        Dim vEmail As New cEmail
        vEmail.vMail.Emitente = "contato@mailservice.example"
        vEmail.vMail.Nome = "TEST 1"
        vEmail.vMail.Destinatario = "destinatario@mail.example"
        vEmail.vMail.Assunto = "Recuperação de Senha"
        vEmail.vMail.ConteudoHTML = vConteudo2
        ' Returns Enviar's result with a timeout of 15000 instead of the default 5000.
        Return vEmail.Enviar(15000)
    End Function
    Public Shared Function Email_EnviarVeltatia(ByVal varDestinatario As String, ByVal varAssunto As String, ByVal varTexto As String, Optional varAnexos As String = "") As Boolean
        Dim vSMTP As New SmtpClient
        Dim vMensagem As New MailMessage
        Try
            ' Each account's password is a setting in ValviZa.ini [Email], kept as BDSenha is.
            vSMTP.Credentials = New NetworkCredential("registro@empresa.example", DesCripto(ConfigGet(Funcoes.App_Path() & "\ValviZa.ini", "Email", "registro@empresa.example", "")))
            vSMTP.Port = 587
            vSMTP.Host = "smtp.empresa.example"
            vSMTP.Timeout = 120000


            Dim vDestinatario As String
            ' The part before the first ';' becomes the To address, and varDestinatario keeps the
            ' rest for the Bcc loop below.
            If InStr(varDestinatario, ";") <> 0 Then
                vDestinatario = cFormat.Left(varDestinatario, InStr(varDestinatario, ";") - 1)
                varDestinatario = Mid(varDestinatario, InStr(varDestinatario, ";") + 1, 999)
            Else
                vDestinatario = varDestinatario
            End If

            vMensagem = New MailMessage
            vMensagem.From = New MailAddress("registro@empresa.example")
            vMensagem.To.Add(vDestinatario)
            ' Each remaining ';'-separated address goes to Bcc. For "a;b;c", To gets a, and Bcc
            ' gets b and then c. A trailing ';' adds nothing, because Mid past the end returns ""
            ' and ends the loop.
            Do While varDestinatario <> ""
                If InStr(varDestinatario, ";") <> 0 Then
                    vDestinatario = cFormat.Left(varDestinatario, InStr(varDestinatario, ";") - 1)
                    varDestinatario = Mid(varDestinatario, InStr(varDestinatario, ";") + 1, 999)
                Else
                    vDestinatario = varDestinatario
                    varDestinatario = ""
                End If
                vMensagem.Bcc.Add(vDestinatario)
            Loop

            Dim vAnexo As String
            ' Splits the attachment list on ';' and skips empty entries. For "x.pdf;;y.pdf", x.pdf
            ' is attached, the empty entry is skipped, and y.pdf is attached after the loop as the
            ' last piece. Each Attachment opens its file, and Libera closes it.
            Do While InStr(varAnexos, ";") <> 0
                vAnexo = cFormat.Left(varAnexos, InStr(varAnexos, ";") - 1)
                varAnexos = Mid(varAnexos, InStr(varAnexos, ";") + 1, 5000)
                If vAnexo <> "" Then
                    vMensagem.Attachments.Add(New Attachment(vAnexo))
                End If
            Loop
            vAnexo = varAnexos
            If vAnexo <> "" Then
                vMensagem.Attachments.Add(New Attachment(vAnexo))
            End If

            vMensagem.Subject = varAssunto
            ' The text is always sent as HTML, so plain-text line breaks are not kept as breaks.
            vMensagem.IsBodyHtml = True
            vMensagem.Body = varTexto
            vSMTP.Send(vMensagem)
            Return True
        Catch ex As Exception
            ' Any failure, including a malformed address or a missing attachment file, is logged
            ' and returns False.
            cFile.AddLogArqTXT("Erro Email (registro@empresa.example) : " & varDestinatario)
            cFile.AddLogArqTXT(ex.Message)
            Return False
        Finally
            Libera(vMensagem, vSMTP)
        End Try
    End Function

    Public Shared Function Email_EnviarVeltatia2(ByVal varEmitenteNome As String, ByVal varDestinatario As String, ByVal varAssunto As String, ByVal varTexto As String, Optional varAnexos As String = "", Optional varTimeOut As Integer = 120000) As Boolean
        ' Only the first address of a ';' list becomes a recipient, and only it is checked.
        If Confere_Email(Split(varDestinatario, ";")(0)) = False Then
            cFile.AddLogArqTXT("Erro confere Email : " & varDestinatario)
            Return False
        End If

        Dim vSMTP As New SmtpClient
        Dim vMensagem As New MailMessage
        Try
            vSMTP.Credentials = New NetworkCredential("mail@notas.example", DesCripto(ConfigGet(Funcoes.App_Path() & "\ValviZa.ini", "Email", "mail@notas.example", "")))
            vSMTP.Port = 587
            vSMTP.Host = "smtp.notas.example"
            ' SmtpClient.Timeout is in milliseconds; the default of 120000 is two minutes.
            vSMTP.Timeout = varTimeOut

            Dim vDestinatario As String
            If InStr(varDestinatario, ";") <> 0 Then
                vDestinatario = cFormat.Left(varDestinatario, InStr(varDestinatario, ";") - 1)
                varDestinatario = Mid(varDestinatario, InStr(varDestinatario, ";") + 1, 999)
            Else
                vDestinatario = varDestinatario
            End If

            vMensagem = New MailMessage
            vMensagem.From = New MailAddress("mail@notas.example")
            vMensagem.To.Add(vDestinatario)
            ' Each message sent by this function also goes as a fixed Bcc copy to one built-in
            ' address.
            vMensagem.Bcc.Add("destinatario@mail.example")

            Dim vAnexo As String
            Do While InStr(varAnexos, ";") <> 0
                vAnexo = cFormat.Left(varAnexos, InStr(varAnexos, ";") - 1)
                varAnexos = Mid(varAnexos, InStr(varAnexos, ";") + 1, 5000)
                If vAnexo <> "" Then vMensagem.Attachments.Add(New Attachment(vAnexo))
            Loop
            vAnexo = varAnexos
            If vAnexo <> "" Then vMensagem.Attachments.Add(New Attachment(vAnexo))
            vMensagem.Subject = varAssunto
            vMensagem.IsBodyHtml = True
            vMensagem.Body = varTexto
            vSMTP.Send(vMensagem)
            ' Success is logged with the single To address actually used.
            cFile.AddLogArqTXT("Email enviado (mail@notas.example) : " & vDestinatario)
            Return True
        Catch ex As Exception
            cFile.AddLogArqTXT("Erro Email (mail@notas.example) : " & varDestinatario)
            cFile.AddLogArqTXT(ex.Message)
            Return False
        Finally
            Libera(vMensagem, vSMTP)
        End Try
    End Function

    Public Shared Function Email_EnviarVeltatiaGD(ByVal varEmitenteNome As String, ByVal varDestinatario As String, ByVal varAssunto As String, ByVal varTexto As String, Optional varAnexos As String = "", Optional varTimeOut As Integer = 120000) As Boolean
        If Confere_Email(Split(varDestinatario, ";")(0)) = False Then
            cFile.AddLogArqTXT("Erro confere Email : " & varDestinatario)
            Return False
        End If

        Dim vSMTP As New SmtpClient
        Dim vMensagem As New MailMessage
        Try
            ' Same flow as Email_EnviarVeltatia2, but with a different account and host, and the
            ' From address carries a display name.
            vSMTP.Credentials = New NetworkCredential("mail@empresa.example", DesCripto(ConfigGet(Funcoes.App_Path() & "\ValviZa.ini", "Email", "mail@empresa.example", "")))
            vSMTP.Port = 587
            vSMTP.Host = "smtpout.secureserver.net"
            vSMTP.Timeout = varTimeOut

            Dim vDestinatario As String
            ' As in Email_EnviarVeltatia2, only the first address is used, and here no Bcc copy is
            ' added.
            If InStr(varDestinatario, ";") <> 0 Then
                vDestinatario = cFormat.Left(varDestinatario, InStr(varDestinatario, ";") - 1)
                varDestinatario = Mid(varDestinatario, InStr(varDestinatario, ";") + 1, 999)
            Else
                vDestinatario = varDestinatario
            End If

            vMensagem = New MailMessage
            ' varEmitenteNome is the display name, given apart from the address so that a comma,
            ' quote or angle bracket in it is kept as text.
            vMensagem.From = New MailAddress("mail@empresa.example", varEmitenteNome)
            vMensagem.To.Add(vDestinatario)
            Dim vAnexo As String
            Do While InStr(varAnexos, ";") <> 0
                vAnexo = cFormat.Left(varAnexos, InStr(varAnexos, ";") - 1)
                varAnexos = Mid(varAnexos, InStr(varAnexos, ";") + 1, 5000)
                If vAnexo <> "" Then vMensagem.Attachments.Add(New Attachment(vAnexo))
            Loop
            vAnexo = varAnexos
            If vAnexo <> "" Then vMensagem.Attachments.Add(New Attachment(vAnexo))
            vMensagem.Subject = varAssunto
            vMensagem.IsBodyHtml = True
            vMensagem.Body = varTexto
            vSMTP.Send(vMensagem)
            ' The "GD" tag in both log lines separates this sender's entries from the others in
            ' the daily log.
            cFile.AddLogArqTXT("Email enviado GD : " & vDestinatario)
            Return True
        Catch ex As Exception
            cFile.AddLogArqTXT("Erro Email GD : " & varDestinatario)
            cFile.AddLogArqTXT(ex.Message)
            Return False
        Finally
            Libera(vMensagem, vSMTP)
        End Try
    End Function

    ''' <summary>
    ''' Closes the message's attachment files, whether it was sent or not, and releases the client.
    ''' Mono's Attachment leaves its stream open when disposed, so each stream is closed first.
    ''' </summary>
    Private Shared Sub Libera(ByVal varMensagem As MailMessage, ByVal varSMTP As SmtpClient)
        For Each vAnexo As Attachment In varMensagem.Attachments
            vAnexo.ContentStream.Dispose()
        Next
        varMensagem.Dispose()
        varSMTP.Dispose()
    End Sub

    Public Shared Function EnviarEmail_MailAzy(ByVal varDestinatario As String, ByVal varAssunto As String, ByVal varTexto As String) As String

    End Function
    Function Enviar_EmailAzy(ByVal vEmitente As String, ByVal vDestinatario As String, ByVal vAssunto As String, ByVal vTexto As String) As Boolean

    End Function
    ''' <summary>
    ''' Sends through the web service, not SMTP. The five cMail fields are added as JSON properties,
    ''' serialized into the request body, and posted as application/json with the given timeout.
    ''' Neither vAnexos nor any attachment is sent.
    ''' </summary>
    Public Function Enviar(Optional varTimeOut As Integer = 5000)
        Dim vConexao As New cConsomeWSAPI
        vConexao.URLWSDL = "http://mailservice.example/Mail/Enviar"

        vConexao.AddJSon("Emitente", vMail.Emitente)
        vConexao.AddJSon("Nome", vMail.Nome)
        vConexao.AddJSon("Destinatario", vMail.Destinatario)
        vConexao.AddJSon("Assunto", vMail.Assunto)
        vConexao.AddJSon("Conteudo", vMail.ConteudoHTML)

        vConexao.ConteudoBody = vConexao.GetJSonStr
        cFile.AddLogArqTXT("cMail")
        Dim vRet = vConexao.SendRequestPOST("application/json", varTimeOut)
        ' Success means only that the returned value is not Nothing and its text contains "200"
        ' somewhere. Nothing, or any text without "200", gives False.
        If Not IsNothing(vRet) AndAlso vRet.ToString.Contains("200") Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Describes an attachment as raw bytes plus its file name and MIME type, the element type of
    ''' the shared vAnexos list.
    ''' </summary>
    Public Class cAnexo
        Public Property Bytes As Byte()
        Public Property Filename As String 'nome do arquivo completo mais extensão
        Public Property MIME As String 'tipo de arquivo
    End Class
    ''' <summary>
    ''' Plain carrier for the fields Enviar posts; no validation is done on them.
    ''' </summary>
    Public Class cMail
        Public Property Emitente As String
        Public Property Nome As String
        Public Property Destinatario As String
        Public Property Assunto As String
        Public Property ConteudoHTML As String 'conteudo no formato html
    End Class

End Class
