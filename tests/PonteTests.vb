''' <summary>
''' One pass of fPrincipal's timer moves rows between the local database and the
''' web one, with this terminal's bridge settings on.
''' </summary>
Public Class PonteTests
    ''' <summary>
    ''' Prepara writes Loc as the ValviZa section's BDCliente and Web as the GestorNet section's
    ''' BDCliente, so every test that calls Prepara works on this same pair of databases.
    ''' </summary>
    Private Const Loc As String = "valviza_loc"
    Private Const Web As String = "valviza_web"

    ''' <summary>Both databases anew, the web one switched on, and the given settings of terminal 001.</summary>
    Private Function Prepara(ByVal ParamArray varConfig() As String) As ValviZa.fPrincipal
        ' Each database is rebuilt and gets the same company row, Id 1 and code 000001, so both
        ' sides start with matching companies.
        For Each vBanco In {Loc, Web}
            NovoBanco(vBanco)
            Executa(vBanco, "insert into empresas (Id, Codigo, CPF, NomeFantasia) values (1, '000001', '12345678000199', 'Loja')")
        Next
        EscreveIni("ValviZa", "ModoBackup=0", "BDCliente=" & Loc)
        EscreveIni("GestorNet", "BDCliente=" & Web)
        ' Terminal 001 is stored with this machine's GetWindowsInstalCryptography value, as every
        ' test that opens fPrincipal does before AbrePrincipal.
        Executa(Loc, "insert into terminais (N_Terminal, WinCrypto) values ('001', '" & ValviZa.cWinInfo.GetWindowsInstalCryptography() & "')")
        ' ServidorWeb is switched on for every terminal ('*') and the bridge for 001. Each
        ' argument of the form "Codigo=Valor" then becomes one more 001 row: "ValviZa-Produtos=1"
        ' appends ", ('001', 'ValviZa-Produtos', '1')". An argument without "=" throws
        ' IndexOutOfRangeException at Split(...)(1), and any text after a second "=" is dropped.
        Executa(Loc, "insert into configpn (N_Terminal, Codigo, Valor) values ('*', 'ServidorWeb', '1'), ('001', 'ValviZa-Bridge', '1')" &
                String.Concat(varConfig.Select(Function(c) ", ('001', '" & c.Split("="c)(0) & "', '" & c.Split("="c)(1) & "')")))
        ' The form is opened only after the ini and the configpn rows are written, so it starts
        ' with these settings in place.
        Return AbrePrincipal()
    End Function

    <Fact>
    Public Sub Produtos_E_Precos_NosDoisSentidos()
        Dim vPrincipal = Prepara("ValviZa-Produtos=1")
        Try
            ' Product 1 is stamped now on the local side and an hour back on the web side, so the
            ' local copy is the newer one.
            Executa(Loc, "insert into produtos (Id, CodigoProduto, PrecoVenda, UCusto_NotaFiscalGeral, EstQuantidade_000001, KeyDate) values (1, '000001', 10, 5, 7, now())")
            ' On the web, 5 exists only there, 6 has no code, and 20 is a minute old and comes
            ' after 6.
            Executa(Web, "insert into produtos (Id, CodigoProduto, PrecoVenda, UCusto_NotaFiscalGeral, EstQuantidade_000001, KeyDate) values " &
                    "(1, '000001', 9, 4, 1, now() - interval 1 hour), (5, '000005', 20, 8, 3, now()), (6, null, 1, 1, 1, now()), " &
                    "(20, '000020', 2, 6, 12, now() - interval 1 minute)")
            Executa(Loc, "insert into produtos_precos (BigKey, CodigoProduto, PrecoVenda, DataAlteracao) values ('K-LOC', '000001', 10, now())")
            Executa(Web, "insert into produtos_precos (BigKey, CodigoProduto, PrecoVenda, DataAlteracao) values ('K-WEB', '000005', 20, now()), ('K-ANT', '000005', 19, now() - interval 3 day)")

            Passo(vPrincipal)

            ' The newer local values replace the web's 9, 4 and 1. The expected text also fixes
            ' the column scales: two, four and three decimals.
            Assert.Equal("10.00|5.0000|7.000", Executa(Web, "select concat_ws('|', PrecoVenda, UCusto_NotaFiscalGeral, EstQuantidade_000001) from produtos where Id = 1"))
            ' Product 5 comes down with its code and price but not its stock of 3, so the local
            ' stock reads 0 through ifnull.
            Assert.Equal("000005|20.00|0.000", Executa(Loc, "select concat_ws('|', CodigoProduto, PrecoVenda, ifnull(EstQuantidade_000001, 0)) from produtos where Id = 5"))
            ' The web row without a code gets one made from its Id, 6 becoming 000006.
            Assert.Equal("000006", Executa(Web, "select CodigoProduto from produtos where Id = 6"))
            ' In the same pass, product 6 is not copied to the local side.
            Assert.Equal(0L, Executa(Loc, "select count(*) from produtos where Id = 6"))
            ' K-LOC goes up and K-WEB comes down. K-ANT, three days old, is not part of the
            ' exchange: it is excluded here and absent from the local check below.
            Assert.Equal("K-LOC,K-WEB", Executa(Web, "select group_concat(BigKey order by BigKey) from produtos_precos where BigKey <> 'K-ANT'"))
            Assert.Equal("K-LOC,K-WEB", Executa(Loc, "select group_concat(BigKey order by BigKey) from produtos_precos"))

            ' The pass above stopped at product 6; the next one copies 20 down under its web Id, and
            ' the one after must not send its empty cost and stock back up.
            Dim vLog As String = Path.Combine(Pasta, "Logs", "Log-" & Format(Date.Now, "yyyyMMdd") & ".TXT")
            ' Only log text written after this point is searched, so lines from the first pass
            ' cannot fail the check.
            Dim vInicio As Integer = File.ReadAllText(vLog).Length
            Passo(vPrincipal)
            Passo(vPrincipal)
            Assert.Equal("000020", Executa(Loc, "select CodigoProduto from produtos where Id = 20"))
            ' Neither of the two extra passes may log an ID mismatch.
            Assert.DoesNotContain("Diferença de ID's", File.ReadAllText(vLog).Substring(vInicio))
            ' After both extra passes, the web row of product 20 still holds its original cost 6
            ' and stock 12.
            Assert.Equal("6.0000|12.000", Executa(Web, "select concat_ws('|', UCusto_NotaFiscalGeral, EstQuantidade_000001) from produtos where Id = 20"))
        Finally
            ' Dispose sits in Finally so that a failed assertion still closes the form before the
            ' next test opens another.
            vPrincipal.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Passo_ComErro_ReligaOTimer()
        ' The bridge on without the web database: the pass fails, and the timer goes on.
        NovoBanco(Loc)
        EscreveIni("ValviZa", "ModoBackup=0", "BDCliente=" & Loc)
        Executa(Loc, "insert into terminais (N_Terminal, WinCrypto) values ('001', '" & ValviZa.cWinInfo.GetWindowsInstalCryptography() & "'); " &
                "insert into configpn (N_Terminal, Codigo, Valor) values ('001', 'ValviZa-Bridge', '1')")
        Dim vPrincipal = AbrePrincipal()
        Try
            ' The private varProximoLogin field is set a day ahead through reflection, so its time
            ' has not come during this pass.
            GetType(ValviZa.fPrincipal).GetField("varProximoLogin", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(vPrincipal, Date.Now.AddDays(1))
            ' The failure arrives as a TargetInvocationException, the wrapper .NET reflection puts
            ' around an exception thrown by an invoked method.
            Assert.Throws(Of Reflection.TargetInvocationException)(Sub() Passo(vPrincipal))
            ' The timer must be enabled again even after the exception, so one failed pass does
            ' not stop the later ones.
            Assert.True(vPrincipal.Timer1.Enabled)
        Finally
            vPrincipal.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Produtos_SoBaixa_ComD()
        ' With the value D, products only come down to the local side.
        Dim vPrincipal = Prepara("ValviZa-Produtos=D")
        Try
            Executa(Loc, "insert into produtos (Id, CodigoProduto, PrecoVenda, KeyDate) values (1, '000001', 10, now())")
            Executa(Web, "insert into produtos (Id, CodigoProduto, PrecoVenda, KeyDate) values (1, '000001', 9, now() - interval 1 hour), (2, '000002', 3, now())")
            Executa(Loc, "insert into produtos_precos (BigKey, DataAlteracao) values ('K-LOC', now())")
            Passo(vPrincipal)
            ' The local product 1 is newer, yet the web keeps its own price of 9.
            Assert.Equal(9D, CDec(Executa(Web, "select PrecoVenda from produtos where Id = 1")))
            Assert.Equal("000002", Executa(Loc, "select CodigoProduto from produtos where Id = 2"))
            ' No local price row goes up either.
            Assert.Equal(0L, Executa(Web, "select count(*) from produtos_precos"))
        Finally
            vPrincipal.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Clientes_GanhamChaves_E_BaixamOsMaisNovos()
        Dim vPrincipal = Prepara("ValviZa-Clientes=1")
        Try
            ' The web client is inserted without an SKey.
            Executa(Web, "insert into clientes (Nome, DataNascimento) values ('Ana', '1990-05-17')")
            Passo(vPrincipal)
            ' The pass gives the web-born row an SKey marked -Web001- and copies it down under
            ' that same key.
            Dim vSKey As String = Executa(Web, "select SKey from clientes where Nome = 'Ana'")
            Assert.Contains("-Web001-", vSKey)
            ' The local copy holds the birth date in Data_NascimentoIND as year, month and day
            ' digits with no separators.
            Assert.Equal("Ana|19900517", Executa(Loc, "select concat_ws('|', Nome, Data_NascimentoIND) from clientes where SKey = '" & vSKey & "'"))

            ' A KeyDate a minute ahead makes the web row newer than the copy. The group_concat
            ' over the whole table then proves the name was changed in place and no second client
            ' was added.
            Executa(Web, "update clientes set Nome = 'Ana Maria', KeyDate = now() + interval 1 minute")
            Passo(vPrincipal)
            Assert.Equal("Ana Maria", Executa(Loc, "select group_concat(Nome) from clientes"))
        Finally
            vPrincipal.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ContasRP_GanhamBigKey_E_SincronizamPorSKey()
        Dim vPrincipal = Prepara("ValviZa-ContasRP=1")
        Try
            ' The local account starts with no BigKey and no SKey; the web one has BigKey BW.
            Executa(Loc, "insert into contas_rp (Id, KeyDate) values (1, now())")
            Executa(Web, "insert into contas_rp (Id, BigKey, KeyDate) values (7, 'BW', now())")
            Passo(vPrincipal)
            ' The local row gains a BigKey during the pass.
            Assert.NotNull(Executa(Loc, "select BigKey from contas_rp where Id = 1"))
            ' ifnull writes "-" for a missing BigKey, because concat with a null gives null and
            ' group_concat would silently skip that row.
            Dim vChaves As String = "select group_concat(concat(ifnull(BigKey, '-'), '=', SKey) order by SKey) from contas_rp"
            ' Both sides must end with the same BigKey-to-SKey pairs.
            Assert.Equal(Executa(Loc, vChaves), Executa(Web, vChaves))
            ' Each row's SKey marks where it was born: -Loc001- for the local row, -Web001- for
            ' the web one.
            Assert.Contains("-Loc001-", Executa(Web, "select SKey from contas_rp where BigKey <> 'BW'"))
            Assert.Contains("-Web001-", Executa(Loc, "select SKey from contas_rp where BigKey = 'BW'"))
        Finally
            vPrincipal.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Faturamento_Sobe_E_DeixaOsQueJaEstao()
        Dim vPrincipal = Prepara("ValviZa-Faturamento=1")
        Try
            For Each vTabela In {"vendac", "vendai", "pagamentos"}
                ' The test adds SKey and KeyDate columns to both sides before using them.
                Executa(Loc, "alter table " & vTabela & " add column SKey VARCHAR(50) NULL, add column KeyDate TIMESTAMP NULL")
                Executa(Web, "alter table " & vTabela & " add column SKey VARCHAR(50) NULL, add column KeyDate TIMESTAMP NULL")
                ' C1 is new. C2 is an hour old and is given the SKey JA-EXISTE, which the web
                ' already holds with a fixed later KeyDate.
                Executa(Loc, "insert into " & vTabela & " (Id_Chave, KeyDate) values ('C1', now()), ('C2', now() - interval 1 hour)")
                Executa(Loc, "update " & vTabela & " set SKey = 'JA-EXISTE' where Id_Chave = 'C2'")
                Executa(Web, "insert into " & vTabela & " (SKey, KeyDate) values ('JA-EXISTE', '2030-01-01 00:00:00')")
            Next
            Passo(vPrincipal)
            For Each vTabela In {"vendac", "vendai", "pagamentos"}
                ' Each web table ends with two rows: the one that was already there and C1.
                Assert.Equal(2L, Executa(Web, "select count(*) from " & vTabela))
                ' The existing web row keeps its KeyDate, so C2 did not overwrite it.
                Assert.Equal("2030-01-01 00:00:00", Executa(Web, "select cast(KeyDate as char) from " & vTabela & " where SKey = 'JA-EXISTE'"))
                ' C1 has been given a local SKey during the pass.
                Dim vSKey As String = Executa(Loc, "select SKey from " & vTabela & " where Id_Chave = 'C1'")
                Assert.Contains("-Loc001-", vSKey)
                ' C1 reaches the web with a null Id_Chave, so the local key column is not carried
                ' up.
                Assert.Equal(DBNull.Value, Executa(Web, "select Id_Chave from " & vTabela & " where SKey = '" & vSKey & "'"))
            Next
        Finally
            vPrincipal.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub JanelasLargas_DepoisDoClique_UmaPassada()
        Dim vPrincipal = Prepara("ValviZa-Produtos=D")
        Try
            ' This product is five days old.
            Executa(Web, "insert into produtos (Id, CodigoProduto, KeyDate) values (3, '000003', now() - interval 5 day)")
            Passo(vPrincipal)
            ' The ordinary pass does not fetch a product of that age.
            Assert.Equal(0L, Executa(Loc, "select count(*) from produtos"))
            ' Clicking picIcon shows LblInicio, and the next pass reaches older rows.
            vPrincipal.picIcon.PerformClick()
            Assert.True(vPrincipal.LblInicio.Visible)
            Passo(vPrincipal)
            Assert.Equal(1L, Executa(Loc, "select count(*) from produtos where Id = 3"))
            ' After that one pass the label is hidden again.
            Assert.False(vPrincipal.LblInicio.Visible)
            ' The log names each product included, here Id 3.
            Assert.Contains("Incluindo produtos.. 3", File.ReadAllText(Path.Combine(Pasta, "Logs", "Log-" & Format(Date.Now, "yyyyMMdd") & ".TXT")))
        Finally
            vPrincipal.Dispose()
        End Try
    End Sub

End Class
