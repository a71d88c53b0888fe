''' <summary>Jobs 1 and 3: the splash steps and the main window's load on an empty database.</summary>
Public Class InicioTests

    Private Shared Function Espera(ByVal varCondicao As Func(Of Boolean), ByVal varSegundos As Integer) As Boolean
        Dim vFim As Date = Date.Now.AddSeconds(varSegundos)
        Do Until varCondicao() OrElse Date.Now > vFim
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return varCondicao()
    End Function

    <Fact>
    Public Sub Splash_AbreBanco_E_Principal_RegistraTerminal()
        NovoBanco("valviza_inicio")
        Executa("valviza_inicio", "insert into empresas (Id, Codigo, CPF, NomeFantasia) values (1, '000001', '12345678000199', 'Loja Teste')")
        EscreveIni("ValviZa", "ModoBackup=0", "BDCliente=valviza_inicio")
        ValviZa.vgADOComLoc = Nothing
        ValviZa.vgNTerminal = ""

        Dim vSplash As New ValviZa.fSplash()
        vSplash.Show()
        Dim vPrincipal As ValviZa.fPrincipal = Nothing
        Assert.True(Espera(Function()
                               vPrincipal = Application.OpenForms.OfType(Of ValviZa.fPrincipal).FirstOrDefault()
                               Return vPrincipal IsNot Nothing AndAlso vPrincipal.Visible
                           End Function, 120), "fPrincipal não abriu")
        Try
            Assert.Equal(ConnectionState.Open, ValviZa.vgADOComLoc.vADOComLoc.State)
            Assert.False(vPrincipal.LblValviZaINI.Visible)
            Assert.Equal("000001", vPrincipal.lblEmpresa.Text)
            Assert.Equal("12345678000199 - Loja Teste", vPrincipal.lblEmpresaNF.Text)

            Dim vGuid As String = ValviZa.cWinInfo.GetWindowsInstalCryptography()
            Assert.NotEqual("", vGuid)
            Assert.Equal("001", Executa("valviza_inicio", "select N_Terminal from terminais where WinCrypto = '" & vGuid & "'"))
            Assert.Equal(5L, Executa("valviza_inicio", "select count(*) from configpn where N_Terminal = '001' and Codigo like 'ValviZa-%' and Valor = '0'"))

            Dim vIni As String = File.ReadAllText(Path.Combine(Pasta, "ValviZa.ini"))
            For Each vLinha In {"ModoBackup=0", "ModoBackupServerGeral=0", "NTerminal=000", "GeraInventario=0"}
                Assert.Contains(vLinha, vIni)
            Next

            ' This machine as a second terminal: the next number after the highest Id.
            Executa("valviza_inicio", "update terminais set WinCrypto = 'outra-maquina'")
            ValviZa.vgNTerminal = ""
            Assert.Equal("002", ValviZa.PNNumeroTerminal())
        Finally
            vPrincipal.Timer1.Enabled = False
            vPrincipal.Dispose()
            vSplash.Dispose()
        End Try
    End Sub

End Class
