''' <summary>
''' The library code that the program's start does not reach: stock, files, archives, mail, HTTP
''' form posts, grids and PN_Text.
''' </summary>
Public Class BibliotecaTests
    ''' <summary>
    ''' Both stock tests share this database, and NovoLocal rebuilds it from the schema before each
    ''' one.
    ''' </summary>
    Private Const Estoque As String = "valviza_estoque"

    <Fact>
    Public Sub Estoque_MovimentoC_CorrigeParaASuaQuantidade()
        ' NovoLocal rebuilds the database, writes ValviZa.ini with ModoBackup=0 and this
        ' BDCliente, and returns the program's own connection object.
        Dim vBD = NovoLocal(Estoque)
        ' Stock is 5, with movements E 10, C 7, S 2. The stored balances 10, 9, 5 are wrong for
        ' the C row.
        Executa(Estoque, "insert into produtos (CodigoProduto, Descricao, EstQuantidade_000001) values ('P1', 'Produto', 5); " &
                "insert into produtos_movestoquef (DataMovimento, CodigoLoja, CodigoProduto, Quantidade, TipoES, Calc_SaldoEstoque) values " &
                "('2026-01-02', '000001', 'P1', 10, 'E', 10), ('2026-01-03', '000001', 'P1', 7, 'C', 9), ('2026-01-04', '000001', 'P1', 2, 'S', 5)")
        ValviZa.cBDEstoque.Corrige_SaldoMovEstoque(vBD, "000001")
        ' Traced in Id order: E adds 10 to 0, giving 10. C sets the balance to its own quantity,
        ' giving 7 (adding would give 17). S takes 2, giving 5, which matches stock 5.
        Assert.Equal("10.000,7.000,5.000", Executa(Estoque, "select group_concat(Calc_SaldoEstoque order by Id) from produtos_movestoquef"))
    End Sub

    <Fact>
    Public Sub Estoque_CompraQueZeraSaldoNegativo_MantemOCusto()
        Dim vBD = NovoLocal(Estoque)
        ' The open inventory before the purchases counted -5. Two purchases of 5 at cost 10
        ' follow. The first brings the balance from -5 to 0, as its stored balance of 0 shows.
        Executa(Estoque, "insert into produtos (CodigoProduto, Descricao, Unidade, EstQuantidade_000001) values ('P2', 'Produto', 'UN', 5); " &
                "insert into produtos_inventario (CodigoLoja, CodigoProduto, DataInventario, Fechado, EstoqueContado) values ('000001', 'P2', '2026-01-31', 'A', -5); " &
                "insert into produtos_movestoquef (DataMovimento, CodigoLoja, CodigoProduto, Quantidade, CodigoHistorico, TipoES, CustoFiscal, Calc_SaldoEstoque) values " &
                "('2026-02-05', '000001', 'P2', 5, 'NFCompras', 'E', 10, 0), ('2026-02-10', '000001', 'P2', 5, 'NFCompras', 'E', 10, 5)")
        ValviZa.cBDEstoque.Gera_Inventario(vBD, "000001", New Date(2026, 2, 28), False)
        ' -5 + 5 + 5 = 5 counted. Custo_NF stays 10 even though one purchase only zeroed a
        ' negative balance.
        Assert.Equal("5.000|10.0000", Executa(Estoque, "select concat_ws('|', EstoqueContado, Custo_NF) from produtos_inventario where DataInventario = '2026-02-28'"))
    End Sub

    <Fact>
    Public Sub Arquivos_LinhasNaCodificacaoPedida_EZipAcrescentado()
        Dim vTexto As String = Path.Combine(Pasta, "ansi-teste.txt")
        ' Code page 1252 stores each accented letter as one byte. Reading with the same encoding
        ' must give the text back, split at the CRLF into two lines.
        File.WriteAllBytes(vTexto, Text.Encoding.GetEncoding(1252).GetBytes("ação" & vbCrLf & "é"))
        Assert.Equal({"ação", "é"}, ValviZa.cFile.ReadLines(vTexto, Text.Encoding.GetEncoding(1252)))

        Dim vOrigem As String = Path.Combine(Pasta, "zip-origem")
        Dim vDestino As String = Path.Combine(Pasta, "zip-destino")
        For Each vPasta In {vOrigem, vDestino}
            ' Clears folders left by an earlier run so the final listing sees only this run's
            ' files.
            If Directory.Exists(vPasta) Then Directory.Delete(vPasta, True)
        Next
        Directory.CreateDirectory(Path.Combine(vOrigem, "pasta"))
        For Each vNome In {"a.txt", "b.txt", Path.Combine("pasta", "c.txt")}
            File.WriteAllText(Path.Combine(vOrigem, vNome), vNome)
        Next
        Dim vZip As String = Path.Combine(Pasta, "ZIP-TESTE.ZIP")
        ' File.Delete does not throw for a missing file. Each AddFile below must then add to the
        ' same archive rather than replace it.
        File.Delete(vZip)
        ValviZa.cZip.AddFile(vZip, Path.Combine(vOrigem, "a.txt"))
        ValviZa.cZip.AddFile(vZip, Path.Combine(vOrigem, "b.txt"))
        ' c.txt sits inside pasta, but the listing below expects it at the top of the destination.
        ' AddDirectory therefore stores the folder's contents without the folder name.
        ValviZa.cZip.AddDirectory(vZip, Path.Combine(vOrigem, "pasta"))
        ValviZa.cZip.ExtractZip(vZip, vDestino)
        ' GetFiles lists only files directly in the destination, sorted here by name.
        Assert.Equal({"a.txt", "b.txt", "c.txt"}, Directory.GetFiles(vDestino).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
    End Sub

    <Fact>
    Public Sub Email_SMTP_ListaDeEnderecos_EAnexosLiberados()
        Dim vAnexo As String = Path.Combine(Pasta, "anexo-teste.txt")
        File.WriteAllText(vAnexo, "anexo")
        Dim vLog As String = Path.Combine(Pasta, "Logs", "Log-" & Format(Date.Now, "yyyyMMdd") & ".TXT")
        ValviZa.cFile.AddLogArqTXT("Email_SMTP")
        ' Only log text written after this offset is checked. The AddLogArqTXT call above makes
        ' sure the file exists to be read.
        Dim vInicio As Integer = File.ReadAllText(vLog).Length

        ' No mail server answers here, so every send fails; the attachment must be free after it.
        Assert.False(ValviZa.cEmail.Email_EnviarVeltatia("a@x.example", "Teste", "Texto", vAnexo & ";" & Path.Combine(Pasta, "nao-existe.pdf")))
        ' Opening with FileShare.None throws while any handle is still open, so passing this shows
        ' the attachment was released.
        Using File.Open(vAnexo, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
        ' A list passes the address check and reaches the send.
        Assert.False(ValviZa.cEmail.Email_EnviarVeltatia2("ValviZa", "a@x.example;b@y.example", "Teste", "Texto", vAnexo, 2000))
        Using File.Open(vAnexo, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
        ' The error line names the second address, which shows the whole list reached the send.
        Assert.Contains("Erro Email (mail@notas.example) : b@y.example", File.ReadAllText(vLog).Substring(vInicio))
    End Sub

    <Fact>
    Public Sub SendHttpPost_CamposSeparadosECodificados()
        ' Port 0 lets the system pick a free port. The listener is stopped at once so HttpListener
        ' can take that port.
        Dim vPorta As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        vPorta.Start()
        Dim vEndereco As String = "http://127.0.0.1:" & CType(vPorta.LocalEndpoint, Net.IPEndPoint).Port & "/"
        vPorta.Stop()
        Using vOuvinte As New Net.HttpListener()
            vOuvinte.Prefixes.Add(vEndereco)
            vOuvinte.Start()
            ' Accepts one request on a worker task and returns its body, so Result below waits for
            ' the post.
            Dim vCorpo = Threading.Tasks.Task.Run(Function()
                                                      Dim vContexto = vOuvinte.GetContext()
                                                      Using vLeitor As New StreamReader(vContexto.Request.InputStream)
                                                          Dim vTexto As String = vLeitor.ReadToEnd()
                                                          vContexto.Response.Close()
                                                          Return vTexto
                                                      End Using
                                                  End Function)
            Dim vAPI As New ValviZa.cConsomeWSAPI With {.URLWSDL = vEndereco}
            vAPI.AddJSon("Nome", "Ana & Bia")
            vAPI.AddJSon("Cidade", "São Paulo")
            vAPI.SendHttpPost()
            ' Fields are joined with & in the order added. Values are percent-encoded as UTF-8:
            ' space gives %20, & gives %26, ã gives %C3%A3.
            Assert.Equal("Nome=Ana%20%26%20Bia&Cidade=S%C3%A3o%20Paulo", vCorpo.Result)
        End Using
    End Sub

    <Fact>
    Public Sub Grade_LimpaLigadaEReordenaColuna()
        Using vForm As New Form(), vGrade As New DataGridView()
            vForm.Controls.Add(vGrade)
            Dim vTabela As New DataTable()
            vTabela.Columns.Add("A")
            vTabela.Rows.Add("x")
            vGrade.DataSource = vTabela
            ' Clear must unbind the grid's DataSource, and the grid is reached through the form's
            ' controls.
            ValviZa.cForms.Clear(vForm)
            Assert.Null(vGrade.DataSource)
        End Using

        Using vGrade As New DataGridView()
            For Each vNome In {"A", "B", "C"}
                vGrade.Columns.Add(vNome, vNome)
            Next
            ' Shown as C, A, B.
            vGrade.Columns("C").DisplayIndex = 0
            ' B must come right after A whatever the earlier display order was, and no column is
            ' added.
            ValviZa.cGridview.ColumnSetOrder(vGrade, "A", "B")
            Assert.Equal(3, vGrade.Columns.Count)
            Assert.Equal(vGrade.Columns("A").DisplayIndex + 1, vGrade.Columns("B").DisplayIndex)
        End Using
    End Sub

    <Fact>
    Public Sub PN_Text_ValorSemMudanca_NaoAvisa()
        Using vTexto As New ValviZa.PN_Text With {.PNFormato = ValviZa.PN_Text.TextFormato.PMoeda}
            Dim vAvisos As Integer = 0
            AddHandler vTexto.TextChangeComplete, Sub() vAvisos += 1
            ' Calls the private lost-focus handler directly, because no real focus change happens
            ' without a shown form.
            Dim vSai As Action = Sub() GetType(ValviZa.PN_Text).GetMethod("txtPN_LostFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                                     Invoke(vTexto, {Nothing, EventArgs.Empty})
            vTexto.Text = "1234,5"
            vSai()
            vSai()
            ' The second leave with an unchanged value raises nothing, so the count stays at 1.
            Assert.Equal(1, vAvisos)
            ' Leading zeros alone are no change.
            vTexto.PNFormato = ValviZa.PN_Text.TextFormato.PInteiro
            vTexto.Text = "7"
            vSai()
            vTexto.Text = "007"
            vSai()
            ' "007" is the same integer as "7", so only the leave after "7" adds a notice: 1 to 2.
            Assert.Equal(2, vAvisos)
        End Using
    End Sub

End Class
