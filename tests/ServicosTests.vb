''' <summary>The update check, the autoexec and the web login, and the outside calls of the backups, through the stand-in server.</summary>
Public Class ServicosTests

    <Fact>
    Public Sub Atualizacao_SoComOutraVersao_BaixaDescompactaECopia()
        ' A product of the test's own, whose "exe" is not a program, so the run stops short of the
        ' new start and the exit.
        Dim vFonte As String = Path.Combine(Servidor, "Downs", "Executaveis", "ValviZaTeste")
        Directory.CreateDirectory(vFonte)
        File.WriteAllText(Path.Combine(vFonte, "ValviZaTeste.exe"), "versão nova")
        File.WriteAllText(Path.Combine(vFonte, "ValviZaTeste.exe.config"), "<configuration />")
        Directory.CreateDirectory(Path.Combine(Servidor, "versoes"))
        Directory.CreateDirectory(Path.Combine(Pasta, "Atualizacoes"))
        ' Files left by earlier runs are deleted from both folders, so the assertions see only
        ' what this run writes.
        For Each vVelho In Directory.GetFiles(Pasta, "ValviZaTeste*").Concat(Directory.GetFiles(Path.Combine(Pasta, "Atualizacoes"), "ValviZaTeste*"))
            File.Delete(vVelho)
        Next
        File.WriteAllText(Path.Combine(Pasta, "ValviZaTeste.exe"), "versão velha")
        ' vgVersaoNome and vgVersaoBuild are shared globals that choose the product and the
        ' running version, 1.0.1.
        ValviZa.vgVersaoNome = "ValviZaTeste"
        ValviZa.vgVersaoBuild = "1.0.1"

        File.WriteAllText(Path.Combine(Servidor, "versoes", "ValviZaTeste.txt"), "1.0.1")
        ' The server lists the same 1.0.1, so nothing is downloaded and no .rar appears.
        ValviZa.Verifica_Atualizacoes(Nothing)
        Assert.False(File.Exists(Path.Combine(Pasta, "Atualizacoes", "ValviZaTeste.rar")))

        ' With 1.0.2 on the server, the versions differ and the update goes ahead.
        File.WriteAllText(Path.Combine(Servidor, "versoes", "ValviZaTeste.txt"), "1.0.2")
        ' Mono's WebClient now and then loses a download here, so the run is tried up to three times.
        For vTentativa = 1 To 3
            ' The copied .exe.config shows that a run went all the way through, so it ends the
            ' retries.
            If File.Exists(Path.Combine(Pasta, "ValviZaTeste.exe.config")) Then Exit For
            ' Each try starts again from the old executable.
            File.WriteAllText(Path.Combine(Pasta, "ValviZaTeste.exe"), "versão velha")
            ValviZa.Verifica_Atualizacoes(Nothing)
        Next
        Assert.True(File.Exists(Path.Combine(Pasta, "Atualizacoes", "ValviZaTeste.rar")))
        Assert.Equal("versão nova", File.ReadAllText(Path.Combine(Pasta, "ValviZaTeste.exe")))
        Assert.Equal("<configuration />", File.ReadAllText(Path.Combine(Pasta, "ValviZaTeste.exe.config")))
        ' The replaced executable is kept as the name, "-exe", today's yyyyMMdd and ".old".
        Assert.Equal("versão velha", File.ReadAllText(Path.Combine(Pasta, "ValviZaTeste-exe" & Format(Date.Now, "yyyyMMdd") & ".old")))
    End Sub

    <Fact>
    Public Sub Autoexec_BaixaUnrarEMysqldump()
        ' The archive itself is real: it unpacks where the folder can exist. The program tries a lost
        ' download again at its next start; here the run is tried up to three times while either file is missing.
        Dim vDestino As String = Path.Combine(Pasta, "rar-teste")
        ' The destination is deleted first, so the unpacked file must come from this run.
        If Directory.Exists(vDestino) Then Directory.Delete(vDestino, True)
        For vTentativa = 1 To 3
            ' Both outputs are deleted on every try, so a file left by the previous try cannot
            ' satisfy the check.
            File.Delete(Path.Combine(Pasta, "unrar.dll"))
            If File.Exists(Path.Combine(Pasta, "Atualizacoes", "mysqldump.rar")) Then File.Delete(Path.Combine(Pasta, "Atualizacoes", "mysqldump.rar"))
            ValviZa.Autoexec(Nothing)
            ' Web_Down returns at 100% progress, maybe before the file is closed.
            If Espera(Function() File.Exists(Path.Combine(Pasta, "unrar.dll")) AndAlso ValviZa.cFuncoes.RAR_Descompacta(Path.Combine(Pasta, "Atualizacoes", "mysqldump.rar"), vDestino), 2) Then Exit For
        Next
        ' Both files must match the server's copies byte for byte as text.
        Assert.Equal(File.ReadAllText(Path.Combine(Servidor, "Downs", "DLLs", "unrar.dll")), File.ReadAllText(Path.Combine(Pasta, "unrar.dll")))
        Assert.Equal(File.ReadAllText(Path.Combine(Servidor, "Downs", "App", "mysqldump", "mysqldump.exe")), File.ReadAllText(Path.Combine(vDestino, "mysqldump.exe")))
        ' A missing archive makes RAR_Descompacta return False rather than throw.
        Assert.False(ValviZa.cFuncoes.RAR_Descompacta(Path.Combine(Pasta, "nao-existe.rar"), vDestino))
    End Sub

    <Fact>
    Public Sub LoginVeltatia_RegistraEmpresaTerminalEVersao()
        Dim vBD = NovoLocal("valviza_login")
        Executa("valviza_login", "insert into empresas (Id, Codigo, CPF) values (1, '000001', '98765432000110')")
        ValviZa.vgADOComLoc = vBD
        ' The terminal number is left empty here, yet the line sent must still carry 001.
        ValviZa.vgNTerminal = ""
        ValviZa.vgVersaoNome = "ValviZa"
        ValviZa.vgVersaoBuild = "1.0.09.c"
        Dim vArquivo As String = Path.Combine(Servidor, "logins.txt")
        ValviZa.LoginVeltatia()
        Dim vLinha As String = Nothing
        ' The line is polled for, with a limit of 20, because it may reach logins.txt after
        ' LoginVeltatia returns.
        Assert.True(Espera(Function()
                               vLinha = If(File.Exists(vArquivo), File.ReadAllLines(vArquivo).LastOrDefault(Function(l) l.Contains("98765432000110")), Nothing)
                               Return vLinha IsNot Nothing
                           End Function, 20))
        ' Skip(1) drops the first tab-separated field. The rest must be: CPF, terminal, an empty
        ' field, product name, build, this machine's crypto value, and a final empty field.
        Assert.Equal({"98765432000110", "001", "", "ValviZa", "1.0.09.c", ValviZa.cWinInfo.GetWindowsInstalCryptography(), ""}, vLinha.Split(vbTab).Skip(1))
    End Sub

    <Fact>
    Public Sub Email_E_UploadCare()
        Dim vEmail As New ValviZa.cEmail
        vEmail.vMail.Emitente = "contato@mailer.example"
        vEmail.vMail.Nome = "ValviZa"
        vEmail.vMail.Destinatario = "backup@owner.example"
        ' A new Guid in the subject lets Single pick out this run's message among the stored ones.
        vEmail.vMail.Assunto = "BCK - teste " & Guid.NewGuid().ToString()
        vEmail.vMail.ConteudoHTML = "Baixar: ação"
        Assert.True(vEmail.Enviar(5000))
        Dim vGuardado = Directory.GetFiles(Path.Combine(Servidor, "emails")).Select(Function(f) Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(f))).
            Single(Function(j) CStr(j("Assunto")) = vEmail.vMail.Assunto)
        ' The stored fields must match, including the non-ASCII "ação".
        Assert.Equal("contato@mailer.example|ValviZa|backup@owner.example|Baixar: ação",
                     String.Join("|", {"Emitente", "Nome", "Destinatario", "Conteudo"}.Select(Function(c) CStr(vGuardado(c)))))

        Dim vArquivo As String = Path.Combine(Pasta, "upload-teste.zip")
        ' The 3000 bytes cycle through 0 to 255, so every byte value is sent.
        File.WriteAllBytes(vArquivo, Enumerable.Range(0, 3000).Select(Function(i) CByte(i Mod 256)).ToArray())
        Dim vLink As String = ValviZa.cUploadCare.Envia_Arquivo(vArquivo)
        Assert.Matches("^https://ucarecdn\.com/[0-9a-f-]+/$", vLink)
        ' Splitting the link on "/" gives "https:", "", the host and the id, so index 3 is the id
        ' that names the stored upload.
        Assert.Equal(File.ReadAllBytes(vArquivo), File.ReadAllBytes(Path.Combine(Servidor, "uploads", vLink.Split("/"c)(3))))
        ' A missing file gives Nothing instead of a link.
        Assert.Null(ValviZa.cUploadCare.Envia_Arquivo(Path.Combine(Pasta, "nao-existe.zip")))
    End Sub

    <Fact>
    Public Sub WebDown_ArquivoQueFalta_NaoDeixaArquivo()
        Dim vDestino As String = Pasta & "\Baixados\falta.rar"
        Dim vDown As New ValviZa.cDown
        ' A file the server lacks makes Web_Down return False and leaves nothing at the
        ' destination.
        Assert.False(vDown.Web_Down("https://www.updates-server.example/Downs/App/falta.rar", vDestino, Nothing))
        Assert.False(File.Exists(vDestino))
        ' A deep folder: the part after the first "\" is over 100 characters.
        If Directory.Exists(Path.Combine(Pasta, "Baixados")) Then Directory.Delete(Path.Combine(Pasta, "Baixados"), True)
        Dim vFundo As String = Pasta & "\Baixados\" & New String("a"c, 60) & "\" & New String("b"c, 60) & "\unrar.dll"
        Assert.True(vDown.Web_Down("https://www.updates-server.example/Downs/DLLs/unrar.dll", vFundo, Nothing))
        Assert.True(File.Exists(vFundo))
    End Sub

    <Fact>
    Public Sub AtualizacaoArquivosApp_ArquivoPreso_ParaEGuardaAPasta()
        ' Larger than a FileStream's buffer, as setup.sh makes the site's files.
        Dim vFonte As String = Path.Combine(Servidor, "Downs", "App", "Raldevel2-PI")
        Directory.CreateDirectory(vFonte)
        ' New Byte(65535) has 65536 elements, since VB gives the upper bound, not the count.
        File.WriteAllBytes(Path.Combine(vFonte, "app-teste.dat"), New Byte(65535) {})
        Dim vAlvo As String = Path.Combine(Pasta, "app-teste.dat")
        File.WriteAllText(vAlvo, "velho")
        ' FileShare.None keeps the target locked while the update runs.
        Using File.Open(vAlvo, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            ' The copy over the locked file throws an IOException, and that exception reaches the
            ' caller.
            Assert.Throws(Of IOException)(Sub() ValviZa.Atualiza_Versao_ArquivosApp(Nothing))
        End Using
        ' The downloaded file stays in Atualizacoes, and the target keeps its old text.
        Assert.True(File.Exists(Path.Combine(Pasta, "Atualizacoes", "app-teste.dat")))
        Assert.Equal("velho", File.ReadAllText(vAlvo))
    End Sub

End Class
