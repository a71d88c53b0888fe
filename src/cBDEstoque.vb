''' <summary>
''' Keeps per-store product balances in the EstQuantidade_&lt;store&gt; columns of produtos,
''' together with the movement ledger produtos_movestoquef and the open inventory rows (Fechado 'A')
''' in produtos_inventario. Produtos_MovEstoque is the common write path: it changes the product
''' balance and appends a ledger row carrying the running balance in Calc_SaldoEstoque. The
''' inventory routines first work out a counted balance and cost, then save an inventory row, then
''' record it as a type "A" movement that points back to that row. The repair routines replay the
''' ledger in DataMovimento, Id order, log each difference to a text file on the desktop through
''' cFile.GravaTXT, and rewrite the stored balances. Every method works through the cBancoDados it
''' is given; UpdateRow(Nothing) saves the row from the FindRow call just before it.
''' </summary>
Public Class cBDEstoque
    Public Shared StatusTexto As String
    Public Shared vcsADOCom As cBancoDados
    Public Shared Processando As Boolean = False

    ''' <summary>
    ''' Records one movement. E adds varQuantidade to the store balance, S subtracts it, and A or C
    ''' replace the balance with it; any other letter keeps the balance that was read. For example,
    ''' a balance of 10 with an S of 3 writes 7 to the product and 7 to Calc_SaldoEstoque. A product
    ''' code with no row skips the balance logic, but a ledger row is still written, with a balance
    ''' of 0.
    ''' </summary>
    Shared Sub Produtos_MovEstoque(ByRef vcADOCom As cBancoDados, varIDReferencia As String, varDataMovimento As Date, varCodigoLoja As String, varCodigoProduto As String, varQuantidade As Double, varTipoES As String, varCodigoHistorico As String, varComplemento As String, varCusto As Double)
        Dim CMD As String
        Dim vcDT As DataTable
        Dim varSaldoInicial As Double
        Dim vcDr As DataRow

        ' The column name is built from varCodigoLoja, so the store code must match an existing
        ' EstQuantidade_ column or the query fails.
        CMD = "SELECT TipoItem, EstQuantidade_" & varCodigoLoja & " as Estoque FROM Produtos Where CodigoProduto = '" & varCodigoProduto & "'"
        vcDT = vcADOCom.FillTable(CMD)
        varSaldoInicial = 0
        If vcDT.Rows.Count > 0 Then
            ' Each component is recorded by a recursive call, so a component that is itself of
            ' type "05" is expanded again.
            If vcDT.Rows(0).Item("TipoItem").ToString = "05" Then 'Foi inclusa uma baixa de componentes (kit) em estoque 
                Dim varSubCodigoProduto As String
                Dim varSubQuantidade As Double
                CMD = "SELECT * FROM subProdutos Where CodigoProduto = '" & varCodigoProduto & "'"
                Dim dtComp As DataTable = vcADOCom.FillTable(CMD)
                For iRow As Integer = 0 To dtComp.Rows.Count - 1
                    varSubCodigoProduto = dtComp.Rows(iRow).Item("CodigoComponente").ToString
                    ' The component quantity is scaled by the kit quantity. For example, 2 kits
                    ' that each hold 3 units of a component record a movement of 6 for that
                    ' component.
                    varSubQuantidade = CDbl(dtComp.Rows(iRow).Item("Quantidade").ToString) * varQuantidade
                    Produtos_MovEstoque(vcADOCom, varIDReferencia, varDataMovimento, varCodigoLoja, varSubCodigoProduto, varSubQuantidade, varTipoES, varCodigoHistorico, varComplemento & " - subprod.:" & varCodigoProduto, varCusto)
                Next
                ' The kit itself gets no ledger row and no balance change, and the null-column
                ' update at the end is skipped for it; only its components are recorded.
                Exit Sub
            ElseIf vcDT.Rows(0).Item("TipoItem").ToString = "09" Then 'Foi inclusa uma baixa de serviço não movimenta estoque
                ' The string is converted implicitly to the Double 0. The ledger row is therefore
                ' still written, with quantity 0 and Calc_SaldoEstoque 0, and the product column
                ' is not touched.
                varQuantidade = "0"
                varComplemento = "Serviço - " & varComplemento
            Else
                ' A null or non-numeric store balance is treated as 0 before the movement is
                ' applied.
                If IsNumeric(vcDT.Rows(0).Item("Estoque").ToString) Then
                    varSaldoInicial = CDbl(vcDT.Rows(0).Item("Estoque").ToString)
                Else
                    varSaldoInicial = 0
                End If
                If varTipoES = "E" Then
                    varSaldoInicial = varSaldoInicial + varQuantidade
                End If
                If varTipoES = "S" Then
                    varSaldoInicial = varSaldoInicial - varQuantidade
                End If
                ' A and C both set the balance outright instead of adding to it. The only
                ' difference between them is the guard below.
                If varTipoES = "A" Then
                    varSaldoInicial = varQuantidade
                End If
                If varTipoES = "C" Then
                    varSaldoInicial = varQuantidade
                End If
                'Trava para nao gravar Inventário - > objetivo só gravar no inventário
                If varTipoES <> "A" Then
                    ' For type A, only the ledger row carries the new figure and the product
                    ' column keeps its old value. The value is formatted with three decimals and
                    ' its comma is swapped for a dot, so a comma-decimal culture still produces
                    ' SQL text like "7.500".
                    CMD = "Update Produtos set EstQuantidade_" & varCodigoLoja & " = '" & Replace(Format(varSaldoInicial, "0.000"), ",", ".") & "' Where CodigoProduto = '" & varCodigoProduto & "' "
                    vcADOCom.Comando_SQL(CMD, False)
                End If
            End If
        End If
        ' Every call that reaches this point, whether the product was found or not and whether or
        ' not it is a service, produces one ledger row filled from the parameters.
        vcDr = vcADOCom.FindRow("produtos_movestoquef", "+")
        vcDr("DataMovimento") = varDataMovimento
        vcDr("CodigoLoja") = varCodigoLoja
        vcDr("ID_Referencia") = varIDReferencia
        vcDr("CodigoProduto") = varCodigoProduto
        vcDr("Quantidade") = varQuantidade
        vcDr("CodigoHistorico") = varCodigoHistorico
        vcDr("Complemento") = varComplemento
        vcDr("TipoES") = varTipoES
        vcDr("CustoFiscal") = varCusto
        ' This is the balance after the movement. For an A movement it is the counted quantity,
        ' even though the product column was not updated.
        vcDr("Calc_SaldoEstoque") = varSaldoInicial
        ' UpdateRow is passed Nothing, so it saves the row that the connection object returned
        ' from the FindRow call above.
        vcADOCom.UpdateRow(Nothing)

        'correção de bugs de estoque de ATACAREJO
        vcADOCom.Comando_SQL("UPDATE produtos SET EstQuantidade_000002 = '0' where CodigoProduto = '" & varCodigoProduto & "' and EstQuantidade_000002 is null ", False)
    End Sub

    ''' <summary>
    ''' Returns the date of the newest open inventory for the store, breaking ties by the highest
    ''' Id. When there is none, Return Nothing gives the Date default value rather than a null.
    ''' </summary>
    Shared Function UltimoInventario(ByRef vcADOCom As cBancoDados, varCodigoLoja As String) As Date
        Dim vcDT As DataTable
        Dim CMD As String
        CMD = "Select * from produtos_inventario Where Fechado = 'A' and CodigoLoja = '" & varCodigoLoja & "' Order by DataInventario Desc, Id Desc Limit 1;"
        vcDT = vcADOCom.FillTable(CMD)
        If vcDT.Rows.Count > 0 Then
            ' The date is turned into text and parsed back with CDate, so the parsing follows the
            ' current culture's date format.
            Return CDate(vcDT.Rows(0).Item("DataInventario").ToString)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' For each product, takes the newest inventory on or before varDataInventario as the opening
    ''' balance and cost, and replays the ledger up to that date. It then saves an open inventory
    ''' row for the date and records the result as an A movement. After that it replays the whole
    ''' ledger from zero to check each Calc_SaldoEstoque and the product balance.
    ''' varCorrigeSaldoMovEst decides whether ledger rows are rewritten; a different product balance
    ''' is always rewritten.
    ''' </summary>
    Shared Sub Gera_Inventario(ByRef vcADOCom As cBancoDados, varCodigoLoja As String, varDataInventario As Date, varCorrigeSaldoMovEst As Boolean)
        Dim CMD As String
        ' The same desktop file receives this timestamped header and every difference line written
        ' below.
        Dim varLogTexto As String = Date.Now & " ------> Analisando Estoque "
        Dim varCaminho As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\LanriRo.txt"
        Call cFile.GravaTXT(varCaminho, varLogTexto, False, False)
        CMD = "Select * from produtos Order by CodigoProduto Desc"
        Dim vcDT As DataTable = vcADOCom.FillTable(CMD)

        Dim varIDNew As Long
        Dim varDataInventAnt As String
        Dim varSaldo As Double
        Dim varIDInvent As Long = 0
        Dim varCusto As Double
        For i As Integer = 0 To vcDT.Rows.Count - 1
            If vcDT.Rows(i).Item("CodigoProduto").ToString = "009576" Then
                Beep()
            End If
            ' When the product has no earlier inventory, this far-past date makes the movement
            ' query cover the product's whole history, starting from a balance of 0.
            varDataInventAnt = "1500-01-01"
            varSaldo = 0
            varCusto = 0
            'Pesquisa último inventario 
            CMD = "Select * from produtos_inventario Where CodigoLoja = '" & varCodigoLoja & "' and CodigoProduto = '" & vcDT.Rows(i).Item("CodigoProduto") & "' Order by DataInventario Desc, Id Desc Limit 1;"
            ' Takes the latest inventory dated on or before the target date. An inventory already
            ' saved for the target date itself by an earlier run qualifies.
            CMD = "Select * from produtos_inventario Where DataInventario <= '" & cFormat.DataMySQL(varDataInventario) & "' and CodigoLoja = '" & varCodigoLoja & "' and CodigoProduto = '" & vcDT.Rows(i).Item("CodigoProduto") & "' Order by DataInventario Desc, Id Desc Limit 1;"
            Dim dtInv As DataTable = vcADOCom.FillTable(CMD)
            If dtInv.Rows.Count > 0 Then
                varDataInventAnt = Format(CDate(dtInv.Rows(0).Item("DataInventario").ToString), "yyyy-MM-dd")
                varIDInvent = dtInv.Rows(0).Item("Id").ToString()
                ' The unit cost is chosen in rising priority: the product's
                ' UCusto_NotaFiscalGeral, then the inventory's Calc_CustoMedio if it is positive,
                ' then the inventory's Custo_NF if it is positive. Each candidate is multiplied by
                ' the count here and divided back out below.
                If IsNumeric(dtInv.Rows(0).Item("EstoqueContado").ToString) Then
                    varSaldo = CDbl(dtInv.Rows(0).Item("EstoqueContado").ToString) 'Saldo do último Inventário
                    If IsNumeric(vcDT.Rows(i).Item("UCusto_NotaFiscalGeral").ToString) Then
                        varCusto = CDbl(vcDT.Rows(i).Item("UCusto_NotaFiscalGeral").ToString) * varSaldo
                    End If
                    If IsNumeric(dtInv.Rows(0).Item("Calc_CustoMedio").ToString) Then
                        If CDbl(dtInv.Rows(0).Item("Calc_CustoMedio").ToString) > 0 Then
                            varCusto = CDbl(dtInv.Rows(0).Item("Calc_CustoMedio").ToString) * varSaldo
                        End If
                    End If
                    If IsNumeric(dtInv.Rows(0).Item("Custo_NF").ToString) Then
                        If CDbl(dtInv.Rows(0).Item("Custo_NF").ToString) > 0 Then
                            varCusto = CDbl(dtInv.Rows(0).Item("Custo_NF").ToString) * varSaldo
                        End If
                    End If
                Else
                    ' A non-numeric count leaves both the opening balance and the cost at 0.
                    varSaldo = 0
                End If
                ' For example, a count of 4 with a Custo_NF of 2.5 gives a total of 10, and
                ' dividing by 4 restores the unit cost of 2.5. A count of 0 makes every candidate
                ' total 0, so the cost stays 0.
                If varSaldo > 0 Then
                    varCusto = varCusto / varSaldo
                End If
            End If
            Dim varSaldoFinal As Double

            varSaldoFinal = varSaldo
            ' Both bounds are inclusive, so the earlier inventory's own A movement on its date is
            ' replayed and resets the balance to its count. TotCusto, the line total, is computed
            ' by the database as Quantidade × CustoFiscal.
            CMD = "Select produtos_movestoquef.*, (Quantidade * CustoFiscal) as TotCusto  from produtos_movestoquef Where DataMovimento >= '" & cFormat.DataMySQL(varDataInventAnt) & "' and DataMovimento <= '" & Format(varDataInventario, "yyyy-MM-dd") & "' and  CodigoLoja = '" & varCodigoLoja & "' and CodigoProduto = '" & vcDT.Rows(i).Item("CodigoProduto") & "' Order by DataMovimento, Id "
            Dim dtMov As DataTable = vcADOCom.FillTable(CMD)
            varSaldoFinal = varSaldo
            For iM As Integer = 0 To dtMov.Rows.Count - 1
                ' Purchases update a weighted average cost using the balance from before this
                ' row's quantity is added below, so this block has to stay ahead of the E/S
                ' handling. For example, a balance of 10 at 2.000 plus a purchase of 5 totalling
                ' 20 gives (20 + 20) / 15 = 2.667, rounded to three decimals.
                If dtMov.Rows(iM).Item("CodigoHistorico").ToString = "NFCompras" Then
                    Dim varTotCompra As Double = CDbl(dtMov.Rows(iM).Item("TotCusto").ToString)
                    Dim varQtdCompra As Double = CDbl(dtMov.Rows(iM).Item("Quantidade").ToString)
                    ' A purchase that brings the balance to zero has no average; the cost stays.
                    If varQtdCompra + varSaldoFinal <> 0 Then
                        varCusto = CDbl(Format((varSaldoFinal * varCusto + varTotCompra) / (varQtdCompra + varSaldoFinal), "0.000"))
                    End If
                End If
                ' Same balance rules as Produtos_MovEstoque: E adds, S subtracts, and A or C set
                ' the balance outright.
                If dtMov.Rows(iM).Item("TipoES").ToString = "E" Then
                    varSaldoFinal = varSaldoFinal + CDbl(dtMov.Rows(iM).Item("Quantidade").ToString)
                End If
                If dtMov.Rows(iM).Item("TipoES").ToString = "S" Then
                    varSaldoFinal = varSaldoFinal - CDbl(dtMov.Rows(iM).Item("Quantidade").ToString)
                End If
                If dtMov.Rows(iM).Item("TipoES").ToString = "A" Then
                    varSaldoFinal = CDbl(dtMov.Rows(iM).Item("Quantidade").ToString)
                End If
                If dtMov.Rows(iM).Item("TipoES").ToString = "C" Then
                    varSaldoFinal = CDbl(dtMov.Rows(iM).Item("Quantidade").ToString)
                End If
            Next

            Dim varInserido As Boolean = True
            CMD = "Select * from produtos_inventario Where Fechado = 'A' and CodigoLoja = '" & varCodigoLoja & "' and CodigoProduto = '" & vcDT.Rows(i).Item("CodigoProduto").ToString & "' and DataInventario = '" & Format(varDataInventario, "yyyy-MM-dd") & "' ;"
            ' This string is the filter passed to FindRow. It matches exactly the open row this
            ' routine writes for the store, product and date, so running it again for the same
            ' date targets the same inventory row.
            CMD = "Fechado = 'A' and CodigoLoja = '" & varCodigoLoja & "' and CodigoProduto = '" & vcDT.Rows(i).Item("CodigoProduto").ToString & "' and DataInventario = '" & Format(varDataInventario, "yyyy-MM-dd") & "' ;"
            Dim vcDr As DataRow = vcADOCom.FindRow("produtos_inventario", CMD)
            vcDr("CodigoLoja") = varCodigoLoja
            vcDr("DataInventario") = varDataInventario
            ' A compact yyyyMMdd copy of the date, stored next to the real date.
            vcDr("DataInventarioIND") = Format(varDataInventario, "yyyyMMdd")
            vcDr("Fechado") = "A"
            vcDr("CodigoProduto") = vcDT.Rows(i).Item("CodigoProduto").ToString
            vcDr("Unidade") = vcDT.Rows(i).Item("Unidade").ToString
            vcDr("EstoqueContado") = varSaldoFinal
            ' A zero or negative final balance is saved with a cost of 0, and that cost of 0 is
            ' also what the A movement below receives.
            If varSaldoFinal <= 0 Then varCusto = 0
            vcDr("Custo_NF") = varCusto
            vcADOCom.UpdateRow(Nothing)

            ' Read right after UpdateRow so that the ledger reference "INV-<id>" points to the
            ' inventory row just saved.
            Dim varIDINV As String = vcADOCom.GetRowID

            ' An A movement leaves the product column alone and stores varSaldoFinal as the ledger
            ' balance. That is why the product column is checked separately after the replay
            ' below.
            Produtos_MovEstoque(vcADOCom, "INV-" & varIDINV, varDataInventario, varCodigoLoja, vcDT.Rows(i).Item("CodigoProduto").ToString, varSaldoFinal, "A", "Inventario", "Inventário - A", varCusto)
            varSaldoFinal = 0
            ' The check replays every movement for the store and product from a balance of 0,
            ' including the A row just inserted.
            CMD = "Select * from produtos_movestoquef Where CodigoLoja = '" & varCodigoLoja & "' and CodigoProduto = '" & vcDT.Rows(i).Item("CodigoProduto") & "' Order by DataMovimento, Id "
            dtMov = vcADOCom.FillTable(CMD)
            For iM As Integer = 0 To dtMov.Rows.Count - 1
                If dtMov.Rows(iM).Item("TipoES").ToString = "E" Then
                    varSaldoFinal = varSaldoFinal + CDbl(dtMov.Rows(iM).Item("Quantidade").ToString)
                End If
                If dtMov.Rows(iM).Item("TipoES").ToString = "S" Then
                    varSaldoFinal = varSaldoFinal - CDbl(dtMov.Rows(iM).Item("Quantidade").ToString)
                End If
                If dtMov.Rows(iM).Item("TipoES").ToString = "A" Then
                    'Será corrigido no ultimo loop
                    If CDbl(dtMov.Rows(iM).Item("Calc_SaldoEstoque").ToString) <> varSaldoFinal Then
                        varLogTexto = "Dif. em Mov-A encontrado em : " & vcDT.Rows(i).Item("CodigoProduto").ToString
                        varLogTexto = varLogTexto & " : (err) " & dtMov.Rows(iM).Item("Calc_SaldoEstoque").ToString
                        varLogTexto = varLogTexto & " ---> (corr) " & varSaldoFinal
                        varLogTexto += "   : " & dtMov.Rows(iM).Item("DataMovimento") & " : " & dtMov.Rows(iM).Item("ID")
                        Call cFile.GravaTXT(varCaminho, varLogTexto, False, False)
                        If varCorrigeSaldoMovEst Then
                            varIDNew = vcADOCom.Comando_SQL("Update produtos_movestoquef set Calc_SaldoEstoque = '" & Format(varSaldoFinal, "0.000").Replace(",", ".") & "' Where Id = '" & dtMov.Rows(iM).Item("ID") & "'", False)
                        End If
                    End If
                End If
                If dtMov.Rows(iM).Item("TipoES").ToString = "C" Then
                    ' A C row resets the running balance to its quantity before the comparison, so
                    ' only its stored Calc_SaldoEstoque can differ.
                    varSaldoFinal = CDbl(dtMov.Rows(iM).Item("Quantidade").ToString)
                    If CDbl(dtMov.Rows(iM).Item("Calc_SaldoEstoque").ToString) <> varSaldoFinal Then
                        varLogTexto = "Dif. em Mov-C encontrado em : " & vcDT.Rows(i).Item("CodigoProduto").ToString
                        varLogTexto = varLogTexto & " : (err) " & dtMov.Rows(iM).Item("Calc_SaldoEstoque").ToString
                        varLogTexto = varLogTexto & " ---> (corr) " & varSaldoFinal
                        varLogTexto += "   : " & dtMov.Rows(iM).Item("DataMovimento") & " : " & dtMov.Rows(iM).Item("ID")
                        Call cFile.GravaTXT(varCaminho, varLogTexto, False, False)
                        If varCorrigeSaldoMovEst Then
                            varIDNew = vcADOCom.Comando_SQL("Update produtos_movestoquef set Calc_SaldoEstoque = '" & Format(varSaldoFinal, "0.000").Replace(",", ".") & "' Where Id = '" & dtMov.Rows(iM).Item("ID") & "'", False)
                        End If
                    End If
                End If
                ' Every row gets this general check. The values come from the table read above,
                ' which is not refreshed after corrections, so a mismatched A row is logged and
                ' rewritten a second time here.
                If CDbl(dtMov.Rows(iM).Item("Calc_SaldoEstoque").ToString) <> varSaldoFinal Then
                    varLogTexto = "Dif. em Mov-G encontrado em : " & vcDT.Rows(i).Item("CodigoProduto").ToString
                    varLogTexto = varLogTexto & " : (err) " & dtMov.Rows(iM).Item("Calc_SaldoEstoque").ToString
                    varLogTexto = varLogTexto & " ---> (corr) " & varSaldoFinal
                    varLogTexto += "   : " & dtMov.Rows(iM).Item("DataMovimento") & " : " & dtMov.Rows(iM).Item("ID")
                    Call cFile.GravaTXT(varCaminho, varLogTexto, False, False)
                    If varCorrigeSaldoMovEst Then
                        varIDNew = vcADOCom.Comando_SQL("Update produtos_movestoquef set Calc_SaldoEstoque = '" & Format(varSaldoFinal, "0.000").Replace(",", ".") & "' Where Id = '" & dtMov.Rows(iM).Item("ID") & "'", False)
                    End If
                End If
            Next
            ' Compares against the product balance read at the start, before this routine made any
            ' changes. A null or non-numeric balance is skipped, and a different one is
            ' overwritten whatever varCorrigeSaldoMovEst is.
            Dim varSaldoME As String = vcDT.Rows(i).Item("EstQuantidade_" & varCodigoLoja).ToString
            If IsNumeric(varSaldoME) Then
                If CDbl(varSaldoME) <> varSaldoFinal Then
                    varLogTexto = "Dif. SALDO FINAL ME encontrado em : " & vcDT.Rows(i).Item("CodigoProduto").ToString
                    varLogTexto = varLogTexto & " : " & vcDT.Rows(i).Item("EstQuantidade_" & varCodigoLoja).ToString
                    varLogTexto = varLogTexto & " ---> " & varSaldoFinal
                    varLogTexto = varLogTexto & "   : " & vcDT.Rows(i).Item("Descricao").ToString
                    Call cFile.GravaTXT(varCaminho, varLogTexto, False, False)
                    varIDNew = vcADOCom.Comando_SQL("Update produtos set EstQuantidade_" & varCodigoLoja & " = '" & Format(varSaldoFinal, "0.000").Replace(",", ".") & "' Where CodigoProduto = '" & vcDT.Rows(i).Item("CodigoProduto") & "'", False)
                    ' A positive value returned by Comando_SQL adds a second log line containing
                    ' that value.
                    If varIDNew > 0 Then
                        varLogTexto = "Corrigido por Mov-e : " & varIDNew
                        Call cFile.GravaTXT(varCaminho, varLogTexto, False, False)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the EstoqueContado of the open inventory row for the store, product and date, as
    ''' text. It returns 0 when FindRow yields Nothing or sets vIDNew. With no declared type the
    ''' result is an Object, so callers receive either a String or an Integer.
    ''' </summary>
    Shared Function Procura_SaldoInventario(ByRef vcADOCom As cBancoDados, varCodigoLoja As String, varDataInventario As Date, varCodigoProduto As String)
        Dim CMD As String

        CMD = "Fechado = 'A' and CodigoLoja = '" & varCodigoLoja & "' and CodigoProduto = '" & varCodigoProduto & "' and DataInventario = '" & Format(varDataInventario, "yyyy-MM-dd") & "' ;"
        Dim vcDr As DataRow = vcADOCom.FindRow("produtos_inventario", CMD)
        If vcADOCom.vIDNew = False And Not IsNothing(vcDr) Then
            Return vcDr("EstoqueContado").ToString
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Builds inventory rows from balances already stored in the ledger instead of replaying
    ''' movements. The date is first replaced by cFuncoes.Data_MesFim's result. Each product is
    ''' saved as an open inventory row at that date and recorded as an A movement. Unlike
    ''' Gera_Inventario, it does no cross-check and leaves DataInventarioIND unset.
    ''' </summary>
    Shared Sub Gera_InventarioDesc(ByRef vcADOCom As cBancoDados, varCodigoLoja As String, varDataInventario As Date)
        Dim CMD As String
        varDataInventario = cFuncoes.Data_MesFim(varDataInventario)
        Dim varLogTexto As String = Date.Now & " ------> Analisando Estoque "
        Dim varCaminho As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\LanriRo.txt"

        Call cFile.GravaTXT(varCaminho, varLogTexto, False, False)

        CMD = "Select * from produtos Order by CodigoProduto"
        Dim vcDT As DataTable = vcADOCom.FillTable(CMD)

        Dim varCusto As Double

        For i As Integer = 0 To vcDT.Rows.Count - 1
            varCusto = 0
            'Pesquisa último inventario Retirado .....
            CMD = "Select * from produtos_movestoquef Where TipoES <> 'A' and DataMovimento <= '" & cFormat.DataMySQL(varDataInventario) & "' and CodigoLoja = '" & varCodigoLoja & "' and CodigoProduto = '" & vcDT.Rows(i).Item("CodigoProduto") & "' Order by DataMovimento Desc, Id Desc Limit 1 "
            Dim varSaldoAnt As Double = 0
            Dim dr As DataRow = vcADOCom.FindRow(CMD)
            ' When no movement matches, the opening balance stays 0.
            If vcADOCom.vIDNew = False And Not IsNothing(dr) Then
                varSaldoAnt = CDbl(dr("Calc_SaldoEstoque").ToString)
            End If

            Dim varInserido As Boolean = True
            CMD = "Fechado = 'A' and CodigoLoja = '" & varCodigoLoja & "' and CodigoProduto = '" & vcDT.Rows(i).Item("CodigoProduto").ToString & "' and DataInventario = '" & Format(varDataInventario, "yyyy-MM-dd") & "' ;"
            Dim vcDr As DataRow = vcADOCom.FindRow("produtos_inventario", CMD)
            vcDr("CodigoLoja") = varCodigoLoja
            vcDr("DataInventario") = varDataInventario
            vcDr("Fechado") = "A"
            vcDr("CodigoProduto") = vcDT.Rows(i).Item("CodigoProduto").ToString
            vcDr("Unidade") = vcDT.Rows(i).Item("Unidade").ToString
            vcDr("EstoqueContado") = varSaldoAnt
            ' MCusto_NotaFiscalGeral is checked second and so wins whenever both costs are
            ' numeric. When neither is numeric, the cost is 0.
            If IsNumeric(vcDT.Rows(i).Item("UCusto_NotaFiscalGeral").ToString) Then
                varCusto = CDbl(vcDT.Rows(i).Item("UCusto_NotaFiscalGeral").ToString)
            End If
            If IsNumeric(vcDT.Rows(i).Item("MCusto_NotaFiscalGeral").ToString) Then
                varCusto = CDbl(vcDT.Rows(i).Item("MCusto_NotaFiscalGeral").ToString)
            End If

            vcDr("Custo_NF") = varCusto
            vcADOCom.UpdateRow(Nothing)

            Dim varIDINV As String = vcADOCom.GetRowID

            ' The A movement stores varSaldoAnt as the ledger balance and, as in Gera_Inventario,
            ' leaves the product column unchanged.
            Produtos_MovEstoque(vcADOCom, "INV-" & varIDINV, varDataInventario, varCodigoLoja, vcDT.Rows(i).Item("CodigoProduto").ToString, varSaldoAnt, "A", "Inventario", "Inventário - A", varCusto)
        Next
    End Sub

    ''' <summary>
    ''' Replays each product's ledger from a balance of 0, starting at a fixed cutoff date, and
    ''' always rewrites the mismatches it finds, with no flag to turn that off. It then brings the
    ''' product's store balance in line with the replayed total.
    ''' </summary>
    Shared Sub Corrige_SaldoMovEstoque(ByRef vcADOCom As cBancoDados, varCodigoLoja As String)
        Dim CMD As String
        Dim varLogTexto As String = Date.Now & " ------> Analisando MovEstoque "
        Dim varCaminho As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\LanriRo.txt"
        Call cFile.GravaTXT(varCaminho, varLogTexto, False, False)
        CMD = "Select * from produtos Order by CodigoProduto Desc"
        Dim vcDT As DataTable = vcADOCom.FillTable(CMD)

        Dim varSaldo As Double
        Dim varIDNew As Long

        For i As Integer = 0 To vcDT.Rows.Count - 1
            If vcDT.Rows(i).Item("CodigoProduto").ToString = "001" Then
                Beep()
            End If
            varSaldo = 0
            ' Movements before the cutoff literal are ignored, so the running balance starts at 0
            ' on that date.
            CMD = "Select * from produtos_movestoquef Where DataMovimento >= '2021-12-31' and CodigoLoja = '" & varCodigoLoja & "' and CodigoProduto = '" & vcDT.Rows(i).Item("CodigoProduto") & "' Order by DataMovimento, Id "
            Dim dtMov As DataTable = vcADOCom.FillTable(CMD)
            For iMov As Integer = 0 To dtMov.Rows.Count - 1
                If dtMov.Rows(iMov).Item("TipoES").ToString = "E" Then
                    varSaldo = varSaldo + CDbl(dtMov.Rows(iMov).Item("Quantidade").ToString)
                End If
                If dtMov.Rows(iMov).Item("TipoES").ToString = "S" Then
                    varSaldo = varSaldo - CDbl(dtMov.Rows(iMov).Item("Quantidade").ToString)
                End If
                If dtMov.Rows(iMov).Item("TipoES").ToString = "A" Then
                    ' An A row resets the running balance only when its quantity differs from it,
                    ' and the new figure is then written to Calc_SaldoEstoque. For example, a
                    ' running balance of 8 meeting an A of 10 becomes 10.
                    If CDbl(dtMov.Rows(iMov).Item("Quantidade").ToString) <> varSaldo Then
                        varSaldo = CDbl(dtMov.Rows(iMov).Item("Quantidade").ToString)
                        varIDNew = vcADOCom.Comando_SQL("Update produtos_movestoquef set Calc_SaldoEstoque = '" & Format(varSaldo, "0.000").Replace(",", ".") & "' Where Id = '" & dtMov.Rows(iMov).Item("ID") & "'", False)
                    End If
                End If
                If dtMov.Rows(iMov).Item("TipoES").ToString = "C" Then
                    varSaldo = CDbl(dtMov.Rows(iMov).Item("Quantidade").ToString)
                    ' A C row resets the balance to its quantity; if its stored balance differs,
                    ' the difference is logged and corrected.
                    If CDbl(dtMov.Rows(iMov).Item("Calc_SaldoEstoque").ToString) <> varSaldo Then
                        varLogTexto = "Dif. em Mov-C encontrado em : " & vcDT.Rows(i).Item("CodigoProduto").ToString
                        varLogTexto = varLogTexto & " : (err) " & dtMov.Rows(iMov).Item("Calc_SaldoEstoque").ToString
                        varLogTexto = varLogTexto & " ---> (corr) " & varSaldo
                        varLogTexto += "   : " & dtMov.Rows(iMov).Item("DataMovimento") & " : " & dtMov.Rows(iMov).Item("ID")
                        Call cFile.GravaTXT(varCaminho, varLogTexto, False, False)
                        varIDNew = vcADOCom.Comando_SQL("Update produtos_movestoquef set Calc_SaldoEstoque = '" & Format(varSaldo, "0.000").Replace(",", ".") & "' Where Id = '" & dtMov.Rows(iMov).Item("ID") & "'", False)
                    End If
                End If
                ' This general check compares against the stored value read before the updates
                ' above, so an A or C row just corrected can be written a second time.
                If CDbl(dtMov.Rows(iMov).Item("Calc_SaldoEstoque").ToString) <> varSaldo Then
                    varLogTexto = "Dif. em Mov-G encontrado em : " & vcDT.Rows(i).Item("CodigoProduto").ToString
                    varLogTexto = varLogTexto & " : (err) " & dtMov.Rows(iMov).Item("Calc_SaldoEstoque").ToString
                    varLogTexto = varLogTexto & " ---> (corr) " & varSaldo
                    varLogTexto += "   : " & dtMov.Rows(iMov).Item("DataMovimento") & " : " & dtMov.Rows(iMov).Item("ID")
                    Call cFile.GravaTXT(varCaminho, varLogTexto, False, False)
                    varIDNew = vcADOCom.Comando_SQL("Update produtos_movestoquef set Calc_SaldoEstoque = '" & Format(varSaldo, "0.000").Replace(",", ".") & "' Where Id = '" & dtMov.Rows(iMov).Item("ID") & "'", False)
                End If
            Next

            Dim varSaldoME As String = vcDT.Rows(i).Item("EstQuantidade_" & varCodigoLoja).ToString
            If IsNumeric(varSaldoME) Then
                ' Unlike the ledger repair, this product-balance correction is logged before it is
                ' written.
                If CDbl(varSaldoME) <> varSaldo Then
                    varLogTexto = "Dif. SALDO FINAL ME encontrado em : " & vcDT.Rows(i).Item("CodigoProduto").ToString
                    varLogTexto = varLogTexto & " : " & vcDT.Rows(i).Item("EstQuantidade_" & varCodigoLoja).ToString
                    varLogTexto = varLogTexto & " ---> " & varSaldo
                    varLogTexto = varLogTexto & "   : " & vcDT.Rows(i).Item("Descricao").ToString
                    Call cFile.GravaTXT(varCaminho, varLogTexto, False, False)
                    varIDNew = vcADOCom.Comando_SQL("Update produtos set EstQuantidade_" & varCodigoLoja & " = '" & Format(varSaldo, "0.000").Replace(",", ".") & "' Where CodigoProduto = '" & vcDT.Rows(i).Item("CodigoProduto") & "'", False)
                    If varIDNew > 0 Then
                        varLogTexto = "Corrigido por Mov-e : " & varIDNew
                        Call cFile.GravaTXT(varCaminho, varLogTexto, False, False)
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Only reads data: for each product, it scans C movements from a fixed date onward, newest
    ''' first, and writes matching dates to the desktop log.
    ''' </summary>
    Shared Sub TmpWelvarix(ByRef vcADOCom As cBancoDados, varCodigoLoja As String)
        Dim CMD As String
        Dim varLogTexto As String = Date.Now & " ------> Analisando MovEstoque "
        Dim varCaminho As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\LanriRo.txt"
        Call cFile.GravaTXT(varCaminho, varLogTexto, False, False)
        CMD = "Select * from produtos Order by CodigoProduto Desc"
        Dim vcDT As DataTable = vcADOCom.FillTable(CMD)
        For i As Integer = 0 To vcDT.Rows.Count - 1
            'pega todos os produtos que foram vendidos devolvidos e que tiveram venda na mesma data
            CMD = "Select * from produtos_movestoquef Where TipoES = 'C' and DataMovimento >= '2020-12-31' and CodigoLoja = '" & varCodigoLoja & "' and CodigoProduto = '" & vcDT.Rows(i).Item("CodigoProduto") & "' Order by DataMovimento Desc, Id Desc "
            Dim vcDt1 As DataTable = vcADOCom.FillTable(CMD)
            For i1 As Integer = 0 To vcDt1.Rows.Count - 1
                ' Searches for any movement of the same product and store on the same date whose
                ' codigohistorico contains "Venda".
                CMD = "Select * from produtos_movestoquef Where DataMovimento = '" & cFormat.DataMySQL(CDate(vcDt1.Rows(i1).Item("DataMovimento"))) & "' and CodigoLoja = '" & varCodigoLoja & "' and CodigoProduto = '" & vcDT.Rows(i).Item("CodigoProduto") & "' "
                CMD &= " and codigohistorico like '%Venda%'"
                Dim v As DataRow = vcADOCom.FindRow(CMD)
                ' As in the other lookups here, a vIDNew of False is taken as a match. The row
                ' that is returned is not used further.
                If vcADOCom.vIDNew = False Then
                    varLogTexto = vcDt1.Rows(i1).Item("DataMovimento") & " ; " & vcDT.Rows(i).Item("CodigoProduto") & " ; " & vcDT.Rows(i).Item("Descricao")
                    Call cFile.GravaTXT(varCaminho, varLogTexto, False, False)
                    ' Leaves only the inner loop, so each product writes at most one log line: the
                    ' newest matching date.
                    Exit For
                End If
            Next
        Next
    End Sub

    Shared Function ImportaEstoqueExcel(varArquivoExcel As String, varCodigoLoja As String, varDataInventario As Date, ByRef vcADOCom As cBancoDados) As Boolean
    End Function

    ''' <summary>
    ''' For each product, walks its whole ledger by date and Id and writes to Calc_CNFiscal the
    ''' CustoFiscal of the latest NFCompras row seen so far. Before the first purchase, it carries
    ''' the first non-zero CustoFiscal. For example, costs 0, 3, 5 (NFCompras), 4 produce 0, 3, 5,
    ''' 5.
    ''' </summary>
    Shared Sub CorrigeCustoMovEstoque(ByRef vcADOCom As cBancoDados, varCodigoLoja As String)
        Dim CMD As String = "Select * from produtos Order by CodigoProduto Desc"
        Dim vcDT As DataTable = vcADOCom.FillTable(CMD)
        For i As Integer = 0 To vcDT.Rows.Count - 1
            CMD = "Select * from produtos_movestoquef Where CodigoLoja = '" & varCodigoLoja & "' and CodigoProduto = '" & vcDT.Rows(i).Item("CodigoProduto") & "' Order by DataMovimento, Id"
            Dim dtMov As DataTable = vcADOCom.FillTable(CMD)
            Dim varCNFiscal As Double = 0
            'gravando cadastro e custo dele
            If dtMov.Rows.Count = 1 Then
                If dtMov.Rows(0).Item("CodigoHistorico").ToString = "Cadastro" Then
                    Dim varTextologs As String = Date.Now & " * Somente Cadastro : " & vcDT.Rows(i).Item("CodigoProduto")
                    Dim varCaminh As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\LanriRo.txt"
                    cFile.GravaTXT(varCaminh, varTextologs, False, False)
                End If
            End If
            For iM As Integer = 0 To dtMov.Rows.Count - 1
                'gravando o valor originai da compra
                If varCNFiscal = 0 Then
                    varCNFiscal = CDbl(dtMov.Rows(iM).Item("CustoFiscal").ToString)
                End If
                If dtMov.Rows(iM).Item("CodigoHistorico").ToString = "NFCompras" Then
                    varCNFiscal = CDbl(dtMov.Rows(iM).Item("CustoFiscal").ToString)
                End If
                ' Unlike the three-decimal balances elsewhere in the class, this cost is written
                ' with two decimals.
                Dim vValor As String = Format(varCNFiscal, "0.00").Replace(",", ".")
                vcADOCom.Comando_SQL("Update produtos_movestoquef set Calc_CNFiscal = '" & vValor & "' where id = '" & dtMov.Rows(iM).Item("ID").ToString & "'", False)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds up the open inventory counts for the date across stores, per product. It then values
    ''' that total against the most recent purchase and bonus invoice items dated on or before the
    ''' date, consuming quantities from the newest backwards. The resulting average unit cost is
    ''' written to Calc_CustoMedio on every open row for that product and date, where
    ''' Gera_Inventario uses it as a cost candidate when it is positive.
    ''' </summary>
    Shared Sub CalculaCustoMedioInventario(varDataInventario As Date, ByRef vcADOCom As cBancoDados)
        Dim CMD As String = "Select *, sum(EstoqueContado) as TotEstoque from produtos_inventario Where Fechado = 'A'" &
            " and DataInventario = '" & cFormat.DataMySQL(varDataInventario) & "' Group by CodigoProduto ;"
        Dim vcLogCusto As String = App_Path() & "\Logs\Log-Custos.txt"
        Dim vcTextoLog As String = ""
        Dim vcDT As DataTable = vcADOCom.FillTable(CMD)
        For i As Integer = 0 To vcDT.Rows.Count - 1

            'montagem do SELECT para pegar compras
            Dim varSubCMD1 As String = " LEFT JOIN fiscalc ON fiscali.id_referencia = concat('NFC-', fiscalc.id_Chave) "
            Dim varSubCMD2 As String = " and (fiscalc.TipoOperacao = 'Compra' or fiscalc.TipoOperacao = 'Brinde') "
            varSubCMD2 &= " and fiscalc.DataEntrada <= '" & cFormat.DataMySQL(varDataInventario) & "'"

            Dim vCodPdt As String = vcDT.Rows(i).Item("CodigoProduto")
            CMD = "Select *, fiscalc.TipoOperacao, fiscalc.DataEntrada, fiscalc.NumeroNFe from fiscali " & varSubCMD1 & " Where CodigoProduto = '" & vCodPdt & "'" & varSubCMD2 & " Order by fiscalc.DataEntrada Desc limit 1000"
            Dim dtNfEntrada As DataTable = vcADOCom.FillTable(CMD)


            Dim varTotalCusto As Double = 0
            Dim varEstoqueTotal As Double = CDbl(vcDT.Rows(i).Item("TotEstoque"))
            Dim varEstoqueRestante As Double = CDbl(vcDT.Rows(i).Item("TotEstoque"))
            ' A product with a zero or negative total count is skipped and its Calc_CustoMedio
            ' stays unchanged.
            If varEstoqueTotal <= 0 Then Continue For
            For iNFE As Integer = 0 To dtNfEntrada.Rows.Count - 1
                With dtNfEntrada.Rows(iNFE)
                    ' An item without a numeric cost is skipped entirely: it consumes no quantity
                    ' and writes no log line.
                    If Not IsNumeric(.Item("CustoNotaFiscal")) Then
                        Continue For
                    End If
                    ' For example, a total of 10 meeting a purchase of 6 at 2.00 adds 12 and
                    ' leaves 4. A next purchase of 8 at 3.00 adds only 4 × 3 = 12, giving 24 / 10
                    ' = 2.40.
                    If varEstoqueRestante >= .Item("Quantidade") Then
                        If .Item("TipoOperacao") = "Compra" Then
                            varTotalCusto += CDbl(cFormat.Moeda(.Item("Quantidade") * .Item("CustoNotaFiscal"), "", -1))
                        Else
                            ' A Brinde item still uses up its quantity but adds no cost. Its cost
                            ' is set to 0 in the in-memory row, so the log shows 0.
                            .Item("CustoNotaFiscal") = 0
                        End If
                        varEstoqueRestante -= .Item("Quantidade")
                        vcTextoLog = .Item("TipoOperacao") & " Codigo : " & vCodPdt & "  Qtd : " & .Item("Quantidade") & " Custo : " & cFormat.Moeda(.Item("CustoNotaFiscal"), "", -1) & "  NF : " & .Item("NumeroNFe") & " - " & .Item("DataEntrada")
                    Else
                        If .Item("TipoOperacao") = "Compra" Then
                            varTotalCusto += CDbl(cFormat.Moeda(varEstoqueRestante * .Item("CustoNotaFiscal"), "", -1))
                        Else
                            .Item("CustoNotaFiscal") = 0
                        End If
                        vcTextoLog = .Item("TipoOperacao") & " Codigo : " & vCodPdt & "  Qtd : " & varEstoqueRestante & " Custo : " & cFormat.Moeda(.Item("CustoNotaFiscal"), "", -1) & "  NF : " & .Item("NumeroNFe") & " - " & .Item("DataEntrada")
                        varEstoqueRestante = 0
                    End If
                End With
                ' One log line is written per item consumed, and the loop stops as soon as the
                ' whole count is covered.
                cFile.GravaTXT(vcLogCusto, vcTextoLog, False, False)
                If varEstoqueRestante = 0 Then Exit For
            Next
            ' When purchases do not cover the whole count, the average is taken over the quantity
            ' covered. For example, 12 spread over 4 covered units gives 3.
            If varEstoqueRestante > 0 Then 'Nao foi encontrado todas as compras para cálculo do custo
                cFile.AddLogArqTXT("***Erro -> Falta Compras : " & vCodPdt, "")
                ' When nothing was covered, reducing the remainder by 1 makes the divisor 1, so
                ' the division cannot be by zero and the result is the accumulated cost, which is
                ' 0.
                If varEstoqueTotal = varEstoqueRestante Then
                    varEstoqueRestante -= 1
                End If
                varTotalCusto = cFormat.Moeda(varTotalCusto / (varEstoqueTotal - varEstoqueRestante), "", -1)
            Else
                varTotalCusto = cFormat.Moeda(varTotalCusto / (varEstoqueTotal - varEstoqueRestante), "", -1)
            End If
            ' Every open row of the product for the date receives the same average, whatever its
            ' store.
            vcADOCom.Comando_SQL("Update produtos_inventario set Calc_CustoMedio = '" & cFormat.MoedaMySQL(varTotalCusto, "") & "' Where Fechado = 'A' and DataInventario = '" & cFormat.DataMySQL(varDataInventario) & "' And CodigoProduto = '" & vCodPdt & "' ;", False)
            Call cFuncoes.TempoMilisec(200, True)
        Next

    End Sub

    Shared Sub Recalcula_Custos()
    End Sub

    ''' <summary>
    ''' The null-to-zero update has to come first: in SQL, NULL plus a number is NULL, so a product
    ''' with no value in the second column would otherwise get a null total.
    ''' </summary>
    Shared Sub Calcula_EstoqueTotal(ByRef vcADOCom As cBancoDados)
        'redução para anula bug do sistema para atacarejo
        vcADOCom.Comando_SQL("UPDATE produtos SET EstQuantidade_000002 = '0' where EstQuantidade_000002 is null", False)
        ' estoquetotal adds only these two store columns, so a balance held in any other
        ' EstQuantidade_ column is not included.
        vcADOCom.Comando_SQL("UPDATE produtos SET estoquetotal = EstQuantidade_000001 + EstQuantidade_000002", False)
    End Sub

End Class
