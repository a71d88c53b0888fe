''' <summary>The backups of every database on the server, from the timer and the button.</summary>
Public Class BackupTests
    ''' <summary>
    ''' Root folder for the automatic server-wide backups. Prepara empties it and seeds it with old
    ''' items, and ConfereCopia reads this hour's run folder inside it.
    ''' </summary>
    Private ReadOnly Copias As String = Path.Combine(Pasta, "Copias", "Auto", "ServidorGeral")

    ''' <summary>
    ''' A database of over 5000 rows, whose status estimate is lower than its count, as InnoDB's
    ''' often is, and one to ignore; ServerGeral.ini ignores every other database too, and holds the
    ''' given HoraBck times. An old folder and zip wait to be deleted.
    ''' </summary>
    Private Function Prepara(ByVal varModoBackup As String, ByVal varServerGeral As String, ByVal ParamArray varHoras() As String) As ValviZa.fPrincipal
        ' NovoBanco drops the database and rebuilds it from schema.sql, so the empresas table used
        ' below exists and no rows are left from earlier runs.
        NovoBanco("valviza_bck")
        ' STATS_AUTO_RECALC=0 keeps the stats from analyze, and the update then sets n_rows to
        ' 9000 against 12000 real rows. The rename to grande_velha and back ends on the same name.
        ' ConfereCopia's count of 12000 shows the dump did not stop at the 9000 estimate.
        Executa("valviza_bck", "create table grande (Id INT PRIMARY KEY, Texto VARCHAR(20)) STATS_AUTO_RECALC=0; " &
                "insert into grande select seq, concat('linha-', seq) from seq_1_to_12000; analyze table grande; " &
                "update mysql.innodb_table_stats set n_rows = 9000 where database_name = 'valviza_bck' and table_name = 'grande'; " &
                "rename table grande to grande_velha, grande_velha to grande; " &
                "insert into empresas (Id, Codigo, CPF, NomeFantasia) values (1, '000001', '12345678000199', 'Loja Backup')")
        ' Second database that must not be dumped. It falls into the ignore list built just below.
        NovoBanco("valviza_bck_fora")
        ' Holds every database the server lists except valviza_bck, system databases included.
        Dim vIgnorar As New List(Of String)
        Using vCon = Conexao(), vCmd As New MySql.Data.MySqlClient.MySqlCommand("show databases", vCon), vLeitor = vCmd.ExecuteReader()
            Do While vLeitor.Read()
                If vLeitor.GetString(0) <> "valviza_bck" Then vIgnorar.Add(vLeitor.GetString(0))
            Loop
        End Using
        ' The Select index numbers the keys from 0. Prepara("0", "1", "00:00:00", "23:59:59")
        ' writes BancoIgnorar-0..n plus HoraBck-0=00:00:00 and HoraBck-1=23:59:59. With no hours
        ' given, no HoraBck line is written.
        EscreveIni("ServerGeral", vIgnorar.Select(Function(b, i) "BancoIgnorar-" & i & "=" & b).
                   Concat(varHoras.Select(Function(h, i) "HoraBck-" & i & "=" & h)).ToArray())
        EscreveIni("Veltatia", "IPServidor=localhost")
        ' The tests pass "0" or "1" for each mode. BDCliente names the database whose empresas row
        ' the checks expect.
        EscreveIni("ValviZa", "ModoBackup=" & varModoBackup, "ModoBackupServerGeral=" & varServerGeral, "BDCliente=valviza_bck")

        ' Deleting the whole tree clears any run folder left by an earlier test in the same hour.
        If Directory.Exists(Copias) Then Directory.Delete(Copias, True)
        ' The name follows the same yyyy-MM-dd-HH pattern that ConfereCopia uses for the run
        ' folder.
        Dim vVelha As String = Path.Combine(Copias, "2000-01-01-00")
        Directory.CreateDirectory(vVelha)
        File.WriteAllText(vVelha & ".zip", "zip antigo")
        File.WriteAllText(Path.Combine(Copias, "ontem.zip"), "zip de ontem")
        ' Both the folder and its zip are aged ten days, and ConfereCopia expects both to be gone
        ' after a run.
        For Each vItem In {vVelha, vVelha & ".zip"}
            File.SetLastWriteTime(vItem, Date.Now.AddDays(-10))
            File.SetLastAccessTime(vItem, Date.Now.AddDays(-10))
        Next
        ' The zip dated one day back must survive the same cleanup, which sets the age limit
        ' between one and ten days.
        File.SetLastWriteTime(Path.Combine(Copias, "ontem.zip"), Date.Now.AddDays(-1))
        File.SetLastAccessTime(Path.Combine(Copias, "ontem.zip"), Date.Now.AddDays(-1))
        ' AbrePrincipal leaves Timer1 stopped, so a backup only starts when the test calls Passo
        ' or clicks the button.
        Return AbrePrincipal()
    End Function

    ''' <summary>The dump of this hour's run: every row of both tables, and the zip of its folder.</summary>
    Private Function ConfereCopia() As String
        ' The folder is named for the current hour (pattern yyyy-MM-dd-HH), so the check must run
        ' in the same hour as the backup.
        Dim vPasta As String = Path.Combine(Copias, Format(Date.Now, "yyyy-MM-dd-HH"))
        Dim vDump As String = File.ReadAllText(Path.Combine(vPasta, "valviza_bck-Copia-Geral.SQL"))
        ' Captures the Id that opens each "(Id,'linha-" tuple in the dump. Distinct counts each
        ' row once, so 12000 means every inserted row was written.
        Dim vIds = Text.RegularExpressions.Regex.Matches(vDump, "\((\d+),'linha-").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value).Distinct()
        Assert.Equal(12000, vIds.Count())
        Assert.Contains("Loja Backup", vDump)
        ' valviza_bck_fora is in the ignore list, so it must have no dump file.
        Assert.False(File.Exists(Path.Combine(vPasta, "valviza_bck_fora-Copia-Geral.SQL")))
        Using vZip = Ionic.Zip.ZipFile.Read(vPasta & ".zip")
            ' The zip must hold the dump at its full size, compared with the file still on disk.
            Assert.Contains(vZip.Entries, Function(e) e.FileName.EndsWith("valviza_bck-Copia-Geral.SQL") AndAlso e.UncompressedSize = New FileInfo(Path.Combine(vPasta, "valviza_bck-Copia-Geral.SQL")).Length)
        End Using
        Assert.False(Directory.Exists(Path.Combine(Copias, "2000-01-01-00")))
        Assert.False(File.Exists(Path.Combine(Copias, "2000-01-01-00.zip")))
        Assert.True(File.Exists(Path.Combine(Copias, "ontem.zip")))
        ' Returned so that callers can check further files in the same run folder.
        Return vPasta
    End Function

    ''' <summary>
    ''' Reads every JSON mail file under the server folder and keeps those whose Assunto matches.
    ''' With no emails folder it returns an empty list, so the "before" count works on a fresh
    ''' server.
    ''' </summary>
    Private Function Emails(ByVal varAssunto As String) As List(Of Newtonsoft.Json.Linq.JObject)
        Dim vPasta As String = Path.Combine(Servidor, "emails")
        If Not Directory.Exists(vPasta) Then Return New List(Of Newtonsoft.Json.Linq.JObject)
        ' Sorting by file name fixes the order that Last() relies on in the timer test.
        Return Directory.GetFiles(vPasta).OrderBy(Function(f) f).Select(Function(f) Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(f))).
            Where(Function(j) CStr(j("Assunto")) = varAssunto).ToList()
    End Function

    <Fact>
    Public Sub Timer_Veltatia_CopiaEnviaOZipEOLink()
        Dim vPrincipal = Prepara("1", "0")
        Try
            ' ModoBackup 1 hides the window to the tray after load. This waits up to 10 seconds
            ' for that.
            Assert.True(Espera(Function() Not vPrincipal.Visible, 10))
            ' Built from the CPF, NomeFantasia and Codigo inserted by Prepara.
            Dim vAssunto As String = "BCK - 12345678000199 - Loja Backup - 000001"
            ' Counting first means mails left by earlier runs do not affect the check for exactly
            ' one new mail.
            Dim vAntes As Integer = Emails(vAssunto).Count
            ' The label holds the next backup time. Setting it one minute in the past makes the
            ' next pass find the backup due.
            vPrincipal.lblProximoBCK.Text = Date.Now.AddMinutes(-1)
            Passo(vPrincipal)
            Dim vPasta = ConfereCopia()
            ' With only ModoBackup on, the server-wide mysql dump is not made.
            Assert.False(File.Exists(Path.Combine(vPasta, "##mysql-Copia-Geral.SQL")))
            ' After the run, the next time moves three to six hours ahead, with one minute of
            ' slack at the low end.
            Assert.InRange(CDate(vPrincipal.lblProximoBCK.Text), Date.Now.AddHours(3).AddMinutes(-1), Date.Now.AddHours(6))

            Dim vEmails = Emails(vAssunto)
            Assert.Equal(vAntes + 1, vEmails.Count)
            ' Takes the id from the download line of the newest mail. The upload stored under that
            ' id must be byte-for-byte the run's zip.
            Dim vId As String = Text.RegularExpressions.Regex.Match(CStr(vEmails.Last()("Conteudo")), "Baixar:https://ucarecdn\.com/([0-9a-f-]+)/").Groups(1).Value
            Assert.Equal(File.ReadAllBytes(vPasta & ".zip"), File.ReadAllBytes(Path.Combine(Servidor, "uploads", vId)))
            Assert.Contains("Enviando e-mail", File.ReadAllText(Path.Combine(Pasta, "Logs", "Log-bck-" & Format(Date.Now, "yyyyMMdd") & ".TXT")))
        Finally
            ' Disposing in Finally closes the window even when an assert fails, so the next test's
            ' AbrePrincipal finds only its own fPrincipal.
            vPrincipal.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Botao_ServerGeral_CopiaSemEnviarAntesDaUltimaHora()
        ' Server-wide mode only, with backup hours at midnight and 23:59:59.
        Dim vPrincipal = Prepara("0", "1", "00:00:00", "23:59:59")
        Try
            ' Load has already filled the next-backup label with a date, before any run.
            Assert.True(IsDate(vPrincipal.lblProximoBCK.Text))
            Dim vAntes As Integer = Emails("BCK - ServidorGeral").Count
            ' The button runs the backup at once, without the timer.
            vPrincipal.PN_BtnFA1.PerformClick()
            Dim vPasta = ConfereCopia()
            Dim vMysql As String = File.ReadAllText(Path.Combine(vPasta, "##mysql-Copia-Geral.SQL"))
            ' The grant tables must appear in the mysql dump even though Prepara listed mysql as
            ' ignored.
            For Each vTabela In {"db", "tables_priv", "columns_priv", "procs_priv"}
                Assert.Contains("Table structure for table `" & vTabela & "`", vMysql)
            Next
            ' After a run between the two hours, the next time is today's 23:59:59, the last entry
            ' in HoraBck.
            Assert.Equal(Format(Date.Now, "dd/MM/yyyy") & " 23:59:59", vPrincipal.lblProximoBCK.Text)
            Assert.Contains("valviza_bck_fora", vPrincipal.lstIgnore.Items.Cast(Of String))
            ' No mail is sent for a run before the last hour of the list, and the log says so.
            Assert.Equal(vAntes, Emails("BCK - ServidorGeral").Count)
            Assert.Contains("Sem envio do e-mail", File.ReadAllText(Path.Combine(Pasta, "Logs", "Log-bck-" & Format(Date.Now, "yyyyMMdd") & ".TXT")))
            ' The button is enabled again once the run ends.
            Assert.True(vPrincipal.PN_BtnFA1.Enabled)
        Finally
            vPrincipal.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Timer_ServerGeral_TemAHoraMesmoComOsDoisModos()
        ' Both modes on. The checks show the server-wide rules win: the mysql dump is made and the
        ' next time comes from the hour list.
        Dim vPrincipal = Prepara("1", "1", "00:00:00", "23:59:59")
        Try
            Assert.True(Espera(Function() Not vPrincipal.Visible, 10))
            ' Due one minute ago, so the single pass below runs the backup.
            vPrincipal.lblProximoBCK.Text = Date.Now.AddMinutes(-1)
            Passo(vPrincipal)
            Dim vPasta = ConfereCopia()
            Assert.True(File.Exists(Path.Combine(vPasta, "##mysql-Copia-Geral.SQL")))
            ' Taken from the hour list, not the three-to-six-hour step seen with ModoBackup alone.
            Assert.Equal(Format(Date.Now, "dd/MM/yyyy") & " 23:59:59", vPrincipal.lblProximoBCK.Text)
        Finally
            vPrincipal.Dispose()
        End Try
    End Sub

End Class
