<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test databases on the local MariaDB, made from the schema file, and the INI files beside
''' ValviZa.exe in the test folder.
''' </summary>
Module Banco
    Public ReadOnly Pasta As String = ValviZa.Funcoes.App_Path()
    ''' <summary>The stand-in server's data folder (setup.sh).</summary>
    Public ReadOnly Servidor As String = If(Environment.GetEnvironmentVariable("VALVIZA_STANDIN"), "/var/lib/valviza-standin")

    Public Function Conexao(Optional ByVal varBanco As String = "") As MySql.Data.MySqlClient.MySqlConnection
        Dim vCon As New MySql.Data.MySqlClient.MySqlConnection("Server=localhost;User Id=<DB_USER>;Password=<DB_PASSWORD>;SslMode=Disabled;Database=" & varBanco)
        vCon.Open()
        Return vCon
    End Function

    Public Function Executa(ByVal varBanco As String, ByVal varSql As String) As Object
        Using vCon = Conexao(varBanco), vCmd As New MySql.Data.MySqlClient.MySqlCommand(varSql, vCon)
            Return vCmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Drops and makes the database anew from schema.sql.</summary>
    Public Sub NovoBanco(ByVal varBanco As String)
        Executa("", "drop database if exists " & varBanco & "; create database " & varBanco)
        Executa(varBanco, File.ReadAllText(Path.Combine(Pasta, "schema.sql")))
    End Sub

    Public Sub EscreveIni(ByVal varNome As String, ByVal ParamArray varLinhas() As String)
        File.WriteAllText(Path.Combine(Pasta, varNome & ".ini"), "[" & varNome & "]" & vbCrLf & String.Join(vbCrLf, varLinhas) & vbCrLf)
    End Sub

    ''' <summary>A connection object as the program makes it, on a new local test database.</summary>
    Public Function NovoLocal(ByVal varBanco As String) As ValviZa.cBancoDados
        NovoBanco(varBanco)
        EscreveIni("ValviZa", "ModoBackup=0", "BDCliente=" & varBanco)
        Return New ValviZa.cBancoDados(Nothing)
    End Function
End Module

''' <summary>The program's own start: the splash steps run until fPrincipal shows.</summary>
Module Programa
    Public Function Espera(ByVal varCondicao As Func(Of Boolean), ByVal varSegundos As Integer) As Boolean
        Dim vFim As Date = Date.Now.AddSeconds(varSegundos)
        Do Until varCondicao() OrElse Date.Now > vFim
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return varCondicao()
    End Function

    ''' <summary>
    ''' Shows fSplash as the program does and returns fPrincipal once it is loaded, with its own
    ''' timer stopped so that each test runs the passes it wants. Step 0 (the single-copy mutex)
    ''' runs only when asked, since a second copy in one process would find the first one's mutex.
    ''' </summary>
    Public Function AbrePrincipal(Optional ByVal varPasso0 As Boolean = False) As ValviZa.fPrincipal
        ValviZa.vgADOComLoc = Nothing
        ValviZa.vgADOComWeb = Nothing
        ValviZa.vgNTerminal = ""
        ValviZa.vgVersaoNome = "ValviZaTestes"
        ValviZa.vgVersaoBuild = "1.0.09.c"
        Dim vSplash As New ValviZa.fSplash()
        If Not varPasso0 Then GetType(ValviZa.fSplash).GetField("varLoop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(vSplash, 1)
        vSplash.Show()
        Dim vPrincipal As ValviZa.fPrincipal = Nothing
        ' Step 4 shows fPrincipal, which ModoBackup 1 hides to the tray, and then hides the splash.
        Assert.True(Espera(Function()
                               vPrincipal = Application.OpenForms.OfType(Of ValviZa.fPrincipal).FirstOrDefault()
                               Return vPrincipal IsNot Nothing AndAlso Not vSplash.Visible
                           End Function, 120), "fPrincipal não abriu")
        vPrincipal.Timer1.Enabled = False
        vSplash.Dispose()
        Return vPrincipal
    End Function

    ''' <summary>One pass of fPrincipal's timer.</summary>
    Public Sub Passo(ByVal varPrincipal As ValviZa.fPrincipal)
        GetType(ValviZa.fPrincipal).GetMethod("Timer1_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(varPrincipal, {Nothing, EventArgs.Empty})
        varPrincipal.Timer1.Enabled = False
    End Sub
End Module
