''' <summary>The splash steps and the main window's load on an empty database.</summary>
Public Class InicioTests

    <Fact>
    Public Sub Splash_AbreBanco_E_Principal_RegistraTerminal()
        ' An empty database from the schema, plus the one company the labels are expected to show.
        NovoBanco("valviza_inicio")
        Executa("valviza_inicio", "insert into empresas (Id, Codigo, CPF, NomeFantasia) values (1, '000001', '12345678000199', 'Loja Teste')")
        EscreveIni("ValviZa", "ModoBackup=0", "BDCliente=valviza_inicio")
        ' True also runs splash step 0, the single-copy check that other tests skip.
        Dim vPrincipal = AbrePrincipal(True)
        Try
            Assert.True(vPrincipal.Visible)
            Assert.Equal(ConnectionState.Open, ValviZa.vgADOComLoc.vADOComLoc.State)
            Assert.False(vPrincipal.LblValviZaINI.Visible)
            Assert.Equal("000001", vPrincipal.lblEmpresa.Text)
            Assert.Equal("12345678000199 - Loja Teste", vPrincipal.lblEmpresaNF.Text)

            ' The terminal row is keyed by this machine's value. The first machine on an empty
            ' table gets 001.
            Dim vGuid As String = ValviZa.cWinInfo.GetWindowsInstalCryptography()
            Assert.NotEqual("", vGuid)
            Assert.Equal("001", Executa("valviza_inicio", "select N_Terminal from terminais where WinCrypto = '" & vGuid & "'"))
            ' Load writes five ValviZa- settings for terminal 001, each with value 0.
            Assert.Equal(5L, Executa("valviza_inicio", "select count(*) from configpn where N_Terminal = '001' and Codigo like 'ValviZa-%' and Valor = '0'"))

            Dim vIni As String = File.ReadAllText(Path.Combine(Pasta, "ValviZa.ini"))
            ' Load writes these defaults into ValviZa.ini next to the keys the test gave.
            For Each vLinha In {"ModoBackup=0", "ModoBackupServerGeral=0", "NTerminal=000", "GeraInventario=0"}
                Assert.Contains(vLinha, vIni)
            Next

            ' This machine as a second terminal: the next number after the highest Id.
            Executa("valviza_inicio", "update terminais set WinCrypto = 'outra-maquina'")
            ' Clearing the cached number makes PNNumeroTerminal look it up again. With the only
            ' row now on another machine, it returns the next number, 002.
            ValviZa.vgNTerminal = ""
            Assert.Equal("002", ValviZa.PNNumeroTerminal())
        Finally
            vPrincipal.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Inventario_DoMesPassado_NoPrimeiroPasso()
        NovoBanco("valviza_inventario")
        ' GeraInventario=1 turns on the inventory step of the timer pass.
        EscreveIni("ValviZa", "ModoBackup=0", "GeraInventario=1", "BDCliente=valviza_inventario")
        Dim vPrincipal = AbrePrincipal()
        Try
            ' On an empty database, the first pass starts generating last month's inventory.
            Passo(vPrincipal)
            Assert.Contains("** Gerando invetário : ", vPrincipal.txtLog.Text)
            ' Day 28 of last month, open. The second pass must report it as already generated.
            Executa("valviza_inventario", "insert into produtos_inventario (CodigoLoja, DataInventario, Fechado) values ('000001', '" &
                    Format(Date.Now.AddMonths(-1), "yyyy-MM-28") & "', 'A')")
            vPrincipal.txtLog.Text = ""
            ' Moves the private varProximoLogin a day back before the second pass.
            GetType(ValviZa.fPrincipal).GetField("varProximoLogin", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(vPrincipal, Date.Now.AddDays(-1))
            Passo(vPrincipal)
            ' The message names last month in yyyyMM form.
            Assert.Contains("Invetário de : " & Format(Date.Now.AddMonths(-1), "yyyyMM") & " já gerado.", vPrincipal.txtLog.Text)
        Finally
            vPrincipal.Dispose()
        End Try
    End Sub

End Class
