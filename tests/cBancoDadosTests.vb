''' <summary>The cBancoDados rules that the program rests on.</summary>
Public Class cBancoDadosTests

    <Fact>
    Public Sub FindRow_Encontra_Novo_Mais_E_Falha()
        Dim vBD = NovoLocal("valviza_bd")
        Executa("valviza_bd", "insert into terminais (N_Terminal, WinCrypto) values ('001', 'a'), ('002', 'b'), ('003', 'c')")

        ' The trailing " ;" in the condition is still accepted. The match sets vIDNew False and
        ' vRowNew Existe, and GetRowID gives 2, the Id of the matched row.
        Dim vRow = vBD.FindRow("terminais", "WinCrypto = 'b' ;")
        Assert.False(vBD.vIDNew)
        Assert.Equal(ValviZa.vRowRet.Existe, vBD.vRowNew)
        Assert.Equal("002", vRow("N_Terminal"))
        Assert.Equal(2L, vBD.GetRowID())

        ' With no match, a blank new row is returned. GetRowID now reads 3, the table's highest
        ' Id, not the 2 from before.
        vRow = vBD.FindRow("terminais", "WinCrypto = 'x'")
        Assert.True(vBD.vIDNew)
        Assert.Equal(ValviZa.vRowRet.Novo, vBD.vRowNew)
        Assert.True(IsDBNull(vRow("N_Terminal")))
        Assert.Equal(3L, vBD.GetRowID())

        ' "+" asks for a new empty row with all three columns of terminais.
        vBD.FindRow("terminais", "+")
        Assert.True(vBD.vIDNew)
        Assert.Equal(3, vBD.vDataSet.Columns.Count)

        ' The single-argument form takes a whole query. With descending Ids, limit 1, 1 skips 003
        ' and returns the row with 'b'.
        Assert.Equal("b", vBD.FindRow("select * from terminais order by Id desc limit 1, 1")("WinCrypto"))
        ' A query that finds nothing returns Nothing and sets vIDNew True.
        Assert.Null(vBD.FindRow("select * from terminais where Id > 10"))
        Assert.True(vBD.vIDNew)

        ' A missing table returns Nothing and sets vRowNew to Erro.
        Assert.Null(vBD.FindRow("nao_existe", "Id = 1"))
        Assert.Equal(ValviZa.vRowRet.Erro, vBD.vRowNew)
    End Sub

    <Fact>
    Public Sub UpdateRow_InsereEAltera()
        Dim vBD = NovoLocal("valviza_bd")
        Dim vRow = vBD.FindRow("configpn", "Codigo = 'Teste'")
        vRow("N_Terminal") = "001"
        vRow("Codigo") = "Teste"
        vRow("Valor") = "1"
        Assert.True(vBD.UpdateRow())
        Dim vID = vBD.GetRowID()
        Assert.Equal(vID, CLng(Executa("valviza_bd", "select Id from configpn where Codigo = 'Teste' and Valor = '1'")))

        vRow = vBD.FindRow("configpn", "Codigo = 'Teste'")
        vRow("Valor") = "2"
        ' Saving a found row updates that same Id instead of inserting, so the count stays 1.
        Assert.True(vBD.UpdateRow(Nothing))
        Assert.Equal(vID, vBD.GetRowID())
        Assert.Equal("2", Executa("valviza_bd", "select Valor from configpn where Id = " & vID))
        Assert.Equal(1L, Executa("valviza_bd", "select count(*) from configpn"))

        vRow = vBD.FindRow("configpn", "+")
        vRow("Valor") = New String("x"c, 300)
        ' A 300-character value is refused: UpdateRow returns False and vMessage gets text.
        Assert.False(vBD.UpdateRow())
        Assert.NotEqual("", vBD.vMessage)
    End Sub

    <Fact>
    Public Sub FillTable_Falha_E_OpenBD_SemServidor()
        Dim vBD = NovoLocal("valviza_bd")
        ' FillTable returns Nothing on bad SQL, while Comando_SQL with False throws the
        ' MySqlException.
        Assert.Null(vBD.FillTable("select * from nao_existe"))
        Assert.Throws(Of MySql.Data.MySqlClient.MySqlException)(Function() vBD.Comando_SQL("update nao_existe set a = 1", False))
        ' On success Comando_SQL returns the number of rows affected.
        Assert.Equal(1L, vBD.Comando_SQL("insert into terminais (N_Terminal) values ('001')", False))

        EscreveIni("SemServidor", "IPServidor=servidor-inexistente.invalid")
        Dim vSem As New ValviZa.cBancoDados("SemServidor")
        ' With an unreachable host, OpenBD does not throw; it leaves the connection closed and
        ' fills vMessage.
        vSem.OpenBD("")
        Assert.Equal(ConnectionState.Closed, vSem.vADOComLoc.State)
        Assert.NotEqual("", vSem.vMessage)
    End Sub

End Class
