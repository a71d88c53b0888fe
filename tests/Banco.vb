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
