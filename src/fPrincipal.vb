''' <summary>
''' Runs a tray sync and backup agent whose timer tick drives all the work. On an interval drawn
''' from Randomize, each tick checks for updates, logs in and spots a change of day. With bridge
''' mode on, it pushes and pulls products, prices, clients, accounts and sales between the local
''' connection vgADOComLoc and the web one vgADOComWeb, pairing rows by shared ID, by BigKey, or by
''' an SKey string whose newer KeyDate wins. With a backup mode on, it dumps MySQL databases into
''' zipped SQL files, uploads them and mails a notice. Schedule state sits in form fields and in
''' label text such as lblProximoBCK, and the timer is off while a tick or a manual backup runs, as
''' these methods call DoEvents.
''' </summary>
Public Class fPrincipal
    ''' <summary>
    ''' Local backup mode, read from the INI key ModoBackup in Load. When the key is absent it
    ''' defaults to on, and in this mode the form starts hidden.
    ''' </summary>
    Dim varModoBackUp As Boolean = False
    Dim varModoBridge As Boolean = False
    ''' <summary>
    ''' Server-wide backup mode. When on, it takes over both the scheduled backup and the manual
    ''' button.
    ''' </summary>
    Dim varModoBackUpServerGeral As Boolean = False

    ''' <summary>
    ''' Bridge flags read in Load. Each enables one group of transfers in Timer1_Tick, and all of
    ''' them count only while varModoBridge is on.
    ''' </summary>
    Dim varBridgeClientes As Boolean = False
    ''' <summary>
    ''' A string rather than a flag. "1" sends and downloads products and prices; "D" only downloads
    ''' them.
    ''' </summary>
    Dim varBridgeProdutos As String = "0"
    Dim varBridgeContasRP As Boolean = False
    Dim varBridgeFaturamentos As Boolean = False

    ''' <summary>
    ''' Index into varBCKList for Efetua_BCK, which backs up one INI file per call and wraps back to
    ''' 0 after the last one.
    ''' </summary>
    Dim varBCKNum As Integer = 0
    Dim varBCKList As New List(Of String)
    ''' <summary>
    ''' Position in varBCKHorarios of the backup time now scheduled. Efetua_BCKServidorGeral sends
    ''' its e-mail only when this index has wrapped to 0.
    ''' </summary>
    Dim varBCKHoraNum As Integer = 0
    ''' <summary>
    ''' Backup times of day read from the HoraBck-N keys. The label text is built by joining one of
    ''' these entries to a date.
    ''' </summary>
    Dim varBCKHorarios As New List(Of String)

    ''' <summary>
    ''' Holds the GeraInventario setting. Verifica_Inventario returns at once when it is "0".
    ''' </summary>
    Dim varInventario As Boolean = False
    ''' <summary>
    ''' Starts one day in the past, so the first tick already passes the login check and runs the
    ''' periodic block at once.
    ''' </summary>
    Dim varProximoLogin As Date = Date.Now.AddDays(-1)

    ''' <summary>
    ''' Drag anchor for lblTitulo. Mouse coordinates are relative to the control that raises the
    ''' event, so the label and the panel each keep their own pair.
    ''' </summary>
    Dim X As Single
    Dim Y As Single
    Dim X2 As Single
    Dim Y2 As Single

    ''' <summary>
    ''' While no button is down, the last cursor position inside the label is recorded. While a
    ''' button is held, the form moves by the cursor's offset from that point, so dragging the label
    ''' drags the window.
    ''' </summary>
    Private Sub lblTitulo_MouseMove(sender As Object, e As MouseEventArgs) Handles lblTitulo.MouseMove
        If e.Button = MouseButtons.None Then
            X = e.X
            Y = e.Y
        Else
            Me.Left += e.X - X
            Me.Top += e.Y - Y
        End If
    End Sub
    ''' <summary>
    ''' Same drag logic for the title panel, using the X2/Y2 anchor.
    ''' </summary>
    Private Sub pnlTitulo_MouseMove(sender As Object, e As MouseEventArgs) Handles pnlTitulo.MouseMove
        If e.Button = MouseButtons.None Then
            X2 = e.X
            Y2 = e.Y
        Else
            Me.Left += e.X - X2
            Me.Top += e.Y - Y2
        End If
    End Sub
    ''' <summary>
    ''' Toggles PN_Tab1 between pages 0 and 1. Any index other than 0 goes back to 0.
    ''' </summary>
    Private Sub btnMenuH_Click(sender As Object, e As EventArgs) Handles btnMenuH.Click
        If PN_Tab1.SelectedIndex = 0 Then
            PN_Tab1.SelectedIndex = 1
        Else
            PN_Tab1.SelectedIndex = 0
        End If
    End Sub

    Private Sub btnFechar_Click(sender As Object, e As EventArgs) Handles btnFechar.Click
        Application.Exit()
        Dispose()
        End
    End Sub

    ''' <summary>
    ''' Draws a one-pixel silver frame around the panel. Width and height are reduced by 1 because
    ''' DrawRectangle covers one pixel more than the size it is given.
    ''' </summary>
    Private Sub pnlBody_Paint(sender As Object, e As PaintEventArgs) Handles pnlBody.Paint
        Dim p As Pen = New Pen(Color.Silver, 1)
        e.Graphics.DrawRectangle(p, New Rectangle(0, 0, sender.Width - 1, sender.Height - 1))
        p.Dispose()
    End Sub

    ''' <summary>
    ''' Loads the settings the timer depends on. The database-backed steps run only when the local
    ''' connection is open, which LblValviZaINI records for the rest of the form.
    ''' </summary>
    Private Sub fPrincipal_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim varArquivoConfig As String
        Dim varSecao As String


        ' A closed local connection shows LblValviZaINI. The label's visibility then gates every
        ' step that reads the local database, here and in Timer1_Tick.
        If vgADOComLoc.vADOComLoc.State = ConnectionState.Closed Then
            LblValviZaINI.Visible = True
        End If

        If LblValviZaINI.Visible = False Then
            lblTerminal.Text = PNNumeroTerminal()

            ' Bridge settings come from Config_VeltaTia2, each with "0" as its default, so a
            ' missing key leaves that transfer off.
            varModoBridge = Config_VeltaTia2("ValviZa-Bridge", "0", True, False)

            varBridgeClientes = Config_VeltaTia2("ValviZa-Clientes", "0", True, False)
            varBridgeProdutos = Config_VeltaTia2("ValviZa-Produtos", "0", True, False)
            varBridgeContasRP = Config_VeltaTia2("ValviZa-ContasRP", "0", True, False)
            varBridgeFaturamentos = Config_VeltaTia2("ValviZa-Faturamento", "0", True, False)

            varModoBridge = Config_VeltaTia2("ValviZa-Bridge", "0", True, False)
        End If

        varArquivoConfig = "ValviZa"
        varSecao = varArquivoConfig
        varModoBackUp = ConfigGet(App_Path() & "\" & varArquivoConfig & ".ini", varSecao, "ModoBackup", "1")
        varModoBackUpServerGeral = ConfigGet(App_Path() & "\" & varArquivoConfig & ".ini", varSecao, "ModoBackupServerGeral", "0")

        ' The INI NTerminal value replaces the terminal number set from PNNumeroTerminal above. It
        ' falls back to "000".
        lblTerminal.Text = ConfigGet(App_Path() & "\" & varArquivoConfig & ".ini", varSecao, "NTerminal", "000")

        ' Either backup mode reads its next run from lblProximoBCK.
        If varModoBackUp = "1" Or varModoBackUpServerGeral = "1" Then
            ' lblProximoBCK holds the next backup time as text, which Timer1_Tick compares with
            ' Date.Now. The first run is set Randomize(10, 30) minutes after start.
            lblProximoBCK.Text = Date.Now.AddMinutes(Randomize(10, 30))
            ' File names of the *.ini files under Copias, which Efetua_BCK walks through in turn.
            varBCKList = DirList(App_Path() & "/Copias", "*.ini", TipoRet.FileName)
        End If

        varInventario = ConfigGet(App_Path() & "\" & varArquivoConfig & ".ini", varSecao, "GeraInventario", "0")

        If LblValviZaINI.Visible = False Then
            Dim varRow As DataRow

            ' The row with ID 1 of empresas supplies the company code. That code feeds the SKey
            ' texts and the per-store column names such as EstQuantidade_<code>.
            varRow = vgADOComLoc.FindRow("empresas", "ID = '1'")
            ' Across this form, vIDNew False after FindRow means an existing row was found rather
            ' than a new one prepared.
            If vgADOComLoc.vIDNew = False Then
                vgEmpresaCodigo = varRow("Codigo").ToString
                lblEmpresa.Text = vgEmpresaCodigo
                lblEmpresaNF.Text = varRow("CPF").ToString & " - " & varRow("NomeFantasia").ToString
            End If
        End If

        ' Reads HoraBck-0 up to HoraBck-50 and stops at the first missing key, which the
        ' "(Nothing)" default marks. A gap in the numbering therefore hides every later entry.
        varBCKHorarios.Clear()
        For I = 0 To 50
            Dim varArq As String = App_Path() & "\ServerGeral.ini"
            Dim varTitulo = ConfigGet(varArq, "ServerGeral", "HoraBck-" & I, "(Nothing)")
            If varTitulo = "(Nothing)" Then Exit For
            varBCKHorarios.Add(varTitulo)
        Next

        AddLogTXT(" -> Modo Brigdge : " & varModoBridge)

        ' In backup mode the form starts hidden, showing only in the tray. Hiding waits until the
        ' form is shown, since Show makes it visible again after Load.
        If varModoBackUp = "1" Then BeginInvoke(New MethodInvoker(AddressOf Minimizar))

        ' Shows the build text that the backup e-mail also quotes.
        lblVersaoBuild.Text = vgVersaoBuild
    End Sub

    ''' <summary>
    ''' Fills lstIgnore from the BancoIgnorar-N keys of ServerGeral.ini, stopping at the first
    ''' missing one as the HoraBck loop does. Efetua_BCKServidorGeral skips every database named in
    ''' this list.
    ''' </summary>
    Private Sub Carrega_listaBck()
        lstIgnore.Items.Clear()
        For I = 0 To 50
            Dim varSecao As String = "ServerGeral"
            Dim varArq As String = App_Path() & "\" & varSecao & ".ini"
            Dim varTitulo As String = ConfigGet(varArq, varSecao, "BancoIgnorar-" & I, "(Nothing)")
            If varTitulo = "(Nothing)" Then Exit For
            lstIgnore.Items.Add(varTitulo)
        Next
    End Sub

    ''' <summary>
    ''' The timer is off while the tick runs. DoEvents inside the sync would otherwise let another
    ''' tick start on top of this one. Finally turns it back on, also after an error.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The clock label updates on every tick, even when nothing else is due.
        lblHora.Text = Date.Now
        Timer1.Enabled = False

        Try
            AddLogTXT(" ------------------------------------- ")
            AddLogTXT(" - Próximo LWeb : " & varProximoLogin)

            ' The block below runs once per login interval, not on every tick. The next due time
            ' is set first, so a failure below does not make it run again on the next tick.
            If Date.Now > varProximoLogin Then
                varProximoLogin = Date.Now.AddMinutes(Randomize(40, 80))

                Verifica_Atualizacoes(Nothing)

                If LblValviZaINI.Visible = False Then
                    LoginVeltatia()
                End If

                ' Spots a change of day by comparing the stored two-digit day with today's. The
                ' starting "00" is only replaced. After that, each new day shows LblInicio, which
                ' widens the sync windows once.
                If lblDiaProcessando.Text <> Format(DateTime.Now.Day, "00") Then
                    If lblDiaProcessando.Text <> "00" Then LblInicio.Visible = True
                    lblDiaProcessando.Text = Format(DateTime.Now.Day, "00")
                End If
                ' Puts the window back in the bottom-right corner of the primary screen's working
                ' area.
                Me.Top = Screen.PrimaryScreen.WorkingArea.Height - Me.Height
                Me.Left = Screen.PrimaryScreen.WorkingArea.Width - Me.Width

                If LblValviZaINI.Visible = False Then
                    Verifica_Inventario()
                End If

            End If

            ' varPlus is 1 only on the first bridge run after LblInicio is shown. Each window
            ' grows then: products 1 becomes 6 and 3 becomes 8, prices and sales 1 become 91,
            ' clients 0 become 90, and the contas_rp sync 0 becomes 1.
            If varModoBridge = True Then
                Dim varPlus As Integer = 0

                If LblInicio.Visible = True Then varPlus = 1

                vgADOComWeb.OpenBD("GestorNet")


                ' With "1", products are sent before they are downloaded, then prices the same
                ' way. Each call has its own Try, so one failing call does not stop the rest.
                If varBridgeProdutos = "1" Then
                    Try
                        If Envia_Produtos(1 + (varPlus * 5)) = True Then
                            AddLogTXT(" ---- Atualização OK ---- Envia_Produtos")
                        Else
                            AddLogTXT(" ---- Erro ---- Envia_Produtos")
                        End If
                    Catch ex As Exception
                        AddLogTXT(" ---- Erro ---- Envia_Produtos " & ex.Message)
                    End Try
                    Try
                        If Baixa_Produtos(3 + (varPlus * 5)) = True Then
                            AddLogTXT(" ---- Atualização OK ---- Baixa_Produtos ")
                        Else
                            AddLogTXT(" ---- Erro ---- Baixa_Produtos")
                        End If
                    Catch ex As Exception
                        AddLogTXT(" ---- Erro ---- Baixa_Produtos " & ex.Message)
                    End Try

                    Try
                        If Envia_Precos(1 + (varPlus * 90)) = True Then
                            AddLogTXT(" ---- Atualização OK ---- Envia_Precos")
                        Else
                            AddLogTXT(" ---- Erro ---- Envia_Precos")
                        End If
                    Catch ex As Exception
                        AddLogTXT(" ---- Erro ---- Envia_Precos " & ex.Message)
                    End Try
                    Try
                        If Baixa_Precos(1 + (varPlus * 90)) = True Then
                            AddLogTXT(" ---- Atualização OK ---- Baixa_Precos")
                        Else
                            AddLogTXT(" ---- Erro ---- Baixa_Precos")
                        End If
                    Catch ex As Exception
                        AddLogTXT(" ---- Erro ---- Baixa_Precos " & ex.Message)
                    End Try
                End If
                If varBridgeProdutos = "D" Then
                    Try
                        If Baixa_Produtos(3 + (varPlus * 5)) = True Then
                            AddLogTXT(" ---- Atualização OK ---- Baixa_Produtos ")
                        Else
                            AddLogTXT(" ---- Erro ---- Baixa_Produtos")
                        End If
                    Catch ex As Exception
                        AddLogTXT(" ---- Erro ---- Baixa_Produtos " & ex.Message)
                    End Try

                    Try
                        If Baixa_Precos(1 + (varPlus * 90)) = True Then
                            AddLogTXT(" ---- Atualização OK ---- Baixa_Precos")
                        Else
                            AddLogTXT(" ---- Erro ---- Baixa_Precos")
                        End If
                    Catch ex As Exception
                        AddLogTXT(" ---- Erro ---- Baixa_Precos " & ex.Message)
                    End Try
                End If

                ' With 0 days, the cutoff is today's date, so only rows stamped after midnight
                ' today are read, plus rows that have no SKey. This call has no Try, so an
                ' exception goes to the tick's Finally, which skips the remaining transfers.
                If varBridgeClientes = True Then
                    If Baixa_SyncTabela("clientes", (varPlus * 90)) = True Then
                        AddLogTXT(" ---- Atualização OK ---- clientes")
                    Else
                        AddLogTXT(" ---- Erro ---- clientes")
                    End If
                End If

                ' Envia_ContasRP only fills missing local BigKey values. The rows then travel both
                ' ways through SyncTabela on SKey and KeyDate.
                If varBridgeContasRP = True Then
                    Try
                        If Envia_ContasRP(1 + (varPlus * 90)) = True Then
                            AddLogTXT(" ---- Atualização OK ---- Envia_ContasRP")
                        Else
                            AddLogTXT(" ---- Erro ---- Envia_ContasRP")
                        End If
                    Catch ex As Exception
                        AddLogTXT(" ---- Erro ---- Envia_ContasRP " & ex.Message)
                    End Try
                    Try
                        If SyncTabela("contas_rp", (varPlus * 1)) = True Then
                            AddLogTXT(" ---- Atualização OK ---- Contas SKey ")
                        Else
                            AddLogTXT(" ---- Erro ---- Contas SKey")
                        End If
                    Catch ex As Exception
                        AddLogTXT(" ---- Erro ---- Contas SKey " & ex.Message)
                    End Try
                End If

                ' Sales headers, sales items and payments are only pushed to the web, each as its
                ' own SKey-keyed table.
                If varBridgeFaturamentos = True Then
                    Try
                        If Envia_SyncTabela("vendac", 1 + (varPlus * 90)) = True Then
                            AddLogTXT(" ---- Atualização OK ---- vendac")
                        Else
                            AddLogTXT(" ---- Erro ---- vendac")
                        End If
                    Catch ex As Exception
                        AddLogTXT(" ---- Erro ---- vendac " & ex.Message)
                    End Try
                    Try
                        If Envia_SyncTabela("vendai", 1 + (varPlus * 90)) = True Then
                            AddLogTXT(" ---- Atualização OK ---- vendai")
                        Else
                            AddLogTXT(" ---- Erro ---- vendai")
                        End If
                    Catch ex As Exception
                        AddLogTXT(" ---- Erro ---- vendai " & ex.Message)
                    End Try

                    Try
                        If Envia_SyncTabela("pagamentos", 1 + (varPlus * 90)) = True Then
                            AddLogTXT(" ---- Atualização OK ---- Envia_Pagamentos")
                        Else
                            AddLogTXT(" ---- Erro ---- Envia_Pagamentos")
                        End If
                    Catch ex As Exception
                        AddLogTXT(" ---- Erro ---- Envia_Pagamentos " & ex.Message)
                    End Try
                End If

                ' Clearing LblInicio means the wide windows apply to just one bridge run until the
                ' next day change or a click on picIcon.
                LblInicio.Visible = False
            End If

            ' With the server-wide mode on, the label is that backup's schedule, as the button also
            ' runs that backup then.
            If varModoBackUp = "1" And varModoBackUpServerGeral <> "1" Then
                ' The label text is converted to a date for the comparison. The new time is set
                ' after the call, so it replaces any time the call took from the HoraBck list.
                If Date.Now > lblProximoBCK.Text Then
                    Efetua_BCKServidorGeral("Veltatia")
                    lblProximoBCK.Text = Date.Now.AddMinutes(Randomize(180, 360))
                End If
            End If

            If varModoBackUpServerGeral = "1" Then
                ' The designer text "00/00/0000 00:00" is not a date. Load writes a real date when
                ' either backup mode is on.
                If IsDate(lblProximoBCK.Text) = True Then
                    If Date.Now > lblProximoBCK.Text Then
                        ' Tomorrow at 02:00 is written before the backup runs. When varBCKHorarios
                        ' has entries, the call then overwrites it with the next listed time, so
                        ' the 02:00 value lasts only while the list is empty.
                        lblProximoBCK.Text = Data(Date.Now.AddDays(1)) & " 02:00:00"
                        Efetua_BCKServidorGeral("ServerGeral")
                    End If
                End If
            End If

            AddLogTXT(" ------------------------------------- ")
        Finally
            Timer1.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Works out whether last month's inventory exists. The latest inventory date for "000001" is
    ''' compared as yyyyMM with the previous month.
    ''' </summary>
    Private Sub Verifica_Inventario()
        Dim varAdoCom As cBancoDados
        Dim varDtMes As Date

        If varInventario = "0" Then Exit Sub

        varAdoCom = New cBancoDados(Nothing)
        varDtMes = cBDEstoque.UltimoInventario(varAdoCom, "000001")
        ' With no inventory at all, the date is taken as two months back. That never matches last
        ' month, so the message names the month after it, which is last month.
        If varDtMes = Nothing Then varDtMes = Date.Now.AddMonths(-2)
        If Format(varDtMes, "yyyyMM") <> Format(Date.Now.AddMonths(-1), "yyyyMM") Then
            AddLogTXT("** Gerando invetário : " & Data_MesFim(varDtMes.AddMonths(1)) & " **")
            Application.DoEvents()
        Else
            AddLogTXT("Invetário de : " & Format(varDtMes, "yyyyMM") & " já gerado.")
        End If
    End Sub

    Private Sub btnBridge_Click(sender As Object, e As EventArgs) Handles btnBridge.Click

    End Sub
    ''' <summary>
    ''' Pushes local rows of varTabela to the web, pairing rows by SKey, and the newer KeyDate wins.
    ''' It returns False only when the local select fails; failed rows are logged and the loop goes
    ''' on.
    ''' </summary>
    Private Function Envia_SyncTabela(varTabela As String, varDiasAnt As Integer) As Boolean
        Dim varSql As String
        Dim varLinha As Integer
        Dim varEnviados As Integer

        vgADOComWeb.OpenBD("GestorNet")
        AddLogTXT(" ---- Verificando tabela '" & varTabela & "' ---- ")
        ' Both sides get the SKey and KeyDate columns before the select uses them. On a first run,
        ' this is what creates them.
        Verifica_Tabela_Keys(varTabela, vgADOComLoc)
        Verifica_Tabela_Keys(varTabela, vgADOComWeb)

        AddLogTXT(" ---- Início envio '" & varTabela & "' ---- ")
        ' Rows are read oldest change first. Rows without SKey are always included, whatever
        ' varDiasAnt is.
        varSql = "Select * from " & varTabela & " where SKey is null or KeyDate > '" & Format(Date.Now.AddDays(varDiasAnt * -1), "yyyy-MM-dd") & "' Order by KeyDate, id"
        Dim vTable As DataTable = vgADOComLoc.FillTable(varSql)
        If IsNothing(vTable) = True Then Return False

        Dim varRow As DataRow
        varEnviados = 0
        For varLinha = 0 To (vTable.Rows.Count - 1)
            varRow = vTable.Rows(varLinha)
            lblStatus.Text = "Atualizando " & varTabela & " " & varLinha & " na web... " & vTable.Rows.Count - 1 - varLinha
            Application.DoEvents()

            Dim varAlterarKeyDate As Boolean = False
            ' A null KeyDate is set, in memory only, to Data_MesIni of a year ago, so the
            ' comparison below has a value. It is written back locally only after the web save
            ' succeeds.
            If IsDBNull(varRow("KeyDate")) = True Then
                varRow("KeyDate") = Data_MesIni(Date.Now.AddDays(-365))
                varAlterarKeyDate = True
            End If

            ' A missing SKey is minted and saved locally before the row is sent. "-Loc" and the
            ' last three digits of the company code mark the side and store that created it. Once
            ' more than 100 keys have been minted in one call, the loop stops, and the rest wait
            ' for the next tick.
            If varRow("SKey").ToString = "" Then
                If varEnviados > 99 Then Exit For
                AddLogTXT(" - Atualizando falta de SKey... " & varRow("Id"))
                Dim varSkey As String
                varSkey = GeraBigKey() & "-Loc" & cFormat.Right(vgEmpresaCodigo, 3) & "-" & GeraBigKeyString(20, True)
                vgADOComLoc.Comando_SQL("Update " & varTabela & " set SKey = '" & varSkey & "' Where Id = '" & varRow("Id") & "' ", False)
                varRow("SKey") = varSkey
                varEnviados = varEnviados + 1
            End If

            Dim varRowWeb As DataRow
            ' When a web row with this SKey exists and its KeyDate is the same or later, the local
            ' copy is not newer and is skipped. Otherwise FindRow's row is filled in and saved.
            varRowWeb = vgADOComWeb.FindRow(varTabela, "SKey = '" & varRow("SKey") & "'")
            If IsNothing(varRowWeb) = False And vgADOComWeb.vIDNew = False Then
                If varRow("KeyDate") <= varRowWeb("KeyDate") Then
                    Continue For
                End If
            End If

            AddLogTXT(" - " & varTabela & " - Enviando web... " & varRow("Id"))
            AddLogArqTXT(" Sync - " & varTabela & " - Enviando para web... " & varRow("Id"), "")

            ' Columns are taken in vgADOComLoc.vDataSet order and read from varRow by position, so
            ' that layout has to match vTable. Id is left out so each side keeps its own key, and
            ' Id_Chave is cleared.
            For I = 0 To vgADOComLoc.vDataSet.Columns.Count - 1
                If vgADOComLoc.vDataSet.Columns(I).ColumnName = "Id" Then
                    Continue For
                End If
                If vgADOComLoc.vDataSet.Columns(I).ColumnName = "Id_Chave" Then
                    varRowWeb("Id_Chave") = DBNull.Value
                Else
                    varRowWeb(vgADOComLoc.vDataSet.Columns(I).ColumnName) = varRow(I)
                End If
            Next

            If vgADOComWeb.UpdateRow(Nothing) = True Then
                If varAlterarKeyDate = True Then
                    vgADOComLoc.Comando_SQL("Update " & varTabela & " set KeyDate = '" & DataMySQL(varRow("KeyDate")) & "' Where Id = '" & varRow("Id") & "' ", False)
                End If
            Else
                AddLogTXT(" - ERRO Sync Envia : " & vgADOComWeb.vMessage)
                AddLogArqTXT(" - ERRO Sync Envia : " & vgADOComWeb.vMessage, "")
            End If
        Next
        AddLogTXT(" ---- Fim envio '" & varTabela & "' ---- ")
        lblStatus.Text = "OK"
        Return True
    End Function
    ''' <summary>
    ''' Mirror of Envia_SyncTabela from web to local. Values from web rows are escaped with
    ''' SqlTexto, and web-side SKeys get "-Web" instead of "-Loc".
    ''' </summary>
    Private Function Baixa_SyncTabela(varTabela As String, varDiasAnt As Integer) As Boolean
        Dim varSql As String
        Dim varLinha As Integer
        Dim varEnviados As Integer

        vgADOComWeb.OpenBD("GestorNet")
        AddLogTXT(" ---- Verificando tabela '" & varTabela & "' ---- ")
        Verifica_Tabela_Keys(varTabela, vgADOComLoc)
        Verifica_Tabela_Keys(varTabela, vgADOComWeb)

        AddLogTXT(" ---- Início baixa '" & varTabela & "' ---- ")
        varSql = "Select * from " & varTabela & " where SKey is null or KeyDate > '" & Format(Date.Now.AddDays(varDiasAnt * -1), "yyyy-MM-dd") & "' Order by KeyDate, id"
        Dim vTable As DataTable = vgADOComWeb.FillTable(varSql)
        If IsNothing(vTable) = True Then Return False

        Dim varRow As DataRow
        varEnviados = 0
        For varLinha = 0 To (vTable.Rows.Count - 1)
            varRow = vTable.Rows(varLinha)
            lblStatus.Text = "Atualizando " & varTabela & " " & varLinha & " local ... " & vTable.Rows.Count - 1 - varLinha
            Application.DoEvents()
            Dim varAlterarKeyDate As Boolean = False
            If IsDBNull(varRow("KeyDate")) = True Then
                varRow("KeyDate") = Data_MesIni(Date.Now.AddDays(-365))
                varAlterarKeyDate = True
            End If

            ' Same cap as in the push: once more than 100 SKeys have been minted on the web side
            ' in one call, the loop ends.
            If varRow("SKey").ToString = "" Then
                If varEnviados > 99 Then Exit For
                AddLogTXT(" - Atualizando falta de SKey... " & varRow("Id"))
                Dim varSkey As String
                varSkey = GeraBigKey() & "-Web" & cFormat.Right(vgEmpresaCodigo, 3) & "-" & GeraBigKeyString(20, True)
                vgADOComWeb.Comando_SQL("Update " & varTabela & " set SKey = '" & varSkey & "' Where Id = '" & SqlTexto(varRow("Id")) & "' ", False)
                varRow("SKey") = varSkey
                varEnviados = varEnviados + 1
            End If

            Dim varRowLocal As DataRow
            varRowLocal = vgADOComLoc.FindRow(varTabela, "SKey = '" & SqlTexto(varRow("SKey")) & "'")
            ' Skipped when the local copy's KeyDate is the same or later, as in the push.
            If IsNothing(varRowLocal) = False And vgADOComLoc.vIDNew = False Then
                If varRow("KeyDate") <= varRowLocal("KeyDate") Then
                    Continue For
                End If
            End If

            AddLogTXT(" - " & varTabela & " - Baixando da web... " & varRow("Id"))
            AddLogArqTXT(" Sync - " & varTabela & " - Baixando da web... " & varRow("Id"), "")
            For I = 0 To vgADOComWeb.vDataSet.Columns.Count - 1
                If vgADOComWeb.vDataSet.Columns(I).ColumnName = "Id" Then
                    Continue For
                End If
                If vgADOComWeb.vDataSet.Columns(I).ColumnName = "Id_Chave" Then
                    varRowLocal("Id_Chave") = DBNull.Value
                Else
                    varRowLocal(vgADOComWeb.vDataSet.Columns(I).ColumnName) = varRow(I)
                End If
            Next
            ' For clientes, the local index column gets the birth date as eight digits in yyyyMMdd
            ' form. A value that fails to parse leaves whatever was already there.
            If varTabela.ToLower = "clientes" Then
                Try
                    varRowLocal("Data_NascimentoIND") = Format(CDate(varRow("DataNascimento").ToString), "yyyyMMdd")
                Catch ex As Exception

                End Try
            End If

            If vgADOComLoc.UpdateRow(Nothing) = True Then
                If varAlterarKeyDate = True Then
                    vgADOComWeb.Comando_SQL("Update " & varTabela & " set KeyDate = '" & DataMySQL(varRow("KeyDate")) & "' Where Id = '" & SqlTexto(varRow("Id")) & "' ", False)
                End If
            Else
                AddLogTXT(" - ERRO : Sync Baixa " & vgADOComLoc.vMessage)
                AddLogArqTXT(" - ERRO : Sync Baixa " & vgADOComLoc.vMessage, "")
            End If
        Next
        AddLogTXT(" ---- Fim baixar '" & varTabela & "' ---- ")
        lblStatus.Text = "OK"
        Return True
    End Function

    ''' <summary>
    ''' Deletes one web contas_rp row per SKey group that holds more than one row, removing the id
    ''' that the GROUP BY returned. Groups come largest first, so the loop stops at the first group
    ''' of one. A triple needs two calls.
    ''' </summary>
    Private Sub Elimina_SkeyDuplicados()
        Dim varSql As String
        Dim varLinha As Integer


        vgADOComWeb.OpenBD("GestorNet")
        AddLogTXT(" ---- Verificando tabela '" & "" & "' ---- ")
        varSql = "Select id, SKey, count(id) as QtdReg from contas_rp group by SKey order by count(id) desc"
        Dim vTable As DataTable = vgADOComWeb.FillTable(varSql)
        For varLinha = 0 To (vTable.Rows.Count - 1)
            If vTable.Rows(varLinha)("QtdReg").ToString * 1 > 1 Then
                vgADOComWeb.Comando_SQL("Delete from contas_rp where id = " & vTable.Rows(varLinha)("Id").ToString, False)
                AddLogTXT(" ---- Excluindo '" & vTable.Rows(varLinha)("QtdReg").ToString & " - " & vTable.Rows(varLinha)("Id").ToString)
            Else
                Exit For
            End If
        Next
        AddLogTXT(" ---- OK '" & "" & "' ---- ")
    End Sub

    ''' <summary>
    ''' Runs a full two-way sync of one table. The push runs first, so local changes and newly
    ''' minted SKeys reach the web before the download compares KeyDates. The sub-results are not
    ''' checked, and this always returns True.
    ''' </summary>
    Private Function SyncTabela(varTabela As String, varDiasAnt As Integer) As Boolean

        vgADOComWeb.OpenBD("GestorNet")
        AddLogTXT(" ---- Verificando tabela '" & varTabela & "' ---- ")
        Verifica_Tabela_Keys(varTabela, vgADOComLoc)
        Verifica_Tabela_Keys(varTabela, vgADOComWeb)
        AddLogTXT(" ---- Início Sync '" & varTabela & "' ---- ")

        Envia_SyncTabela(varTabela, varDiasAnt)
        Baixa_SyncTabela(varTabela, varDiasAnt)

        AddLogTXT(" ---- Fim Sync '" & varTabela & "' ---- ")
        lblStatus.Text = "OK"
        Return True
    End Function

    ''' <summary>
    ''' Adds SKey and KeyDate to the table when SHOW FIELDS does not list them. A failed ALTER shows
    ''' a message box, and the caller carries on.
    ''' </summary>
    Private Sub Verifica_Tabela_Keys(varTabela As String, ByRef varAdoCom As cBancoDados)
        Dim varSql As String

        varSql = "SHOW Fields from " & varTabela & " where field = 'SKey' "
        Dim vTable As DataTable = varAdoCom.FillTable(varSql)
        If IsNothing(vTable) = True OrElse vTable.Rows.Count = 0 Then
            Try
                varAdoCom.Comando_SQL("ALTER TABLE " & varTabela & " ADD COLUMN `SKey` VARCHAR(50) NULL DEFAULT NULL", False)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
        varSql = "SHOW Fields from " & varTabela & " where field = 'KeyDate' "
        vTable = varAdoCom.FillTable(varSql)
        If IsNothing(vTable) = True OrElse vTable.Rows.Count = 0 Then
            Try
                ' KeyDate defaults to the insert time and resets on every update. This makes it
                ' the change stamp that the sync queries filter and compare on.
                varAdoCom.Comando_SQL("ALTER TABLE " & varTabela & " ADD COLUMN `KeyDate` TIMESTAMP NULL DEFAULT CURRENT_TIMESTAMP() ON UPDATE CURRENT_TIMESTAMP()", False)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Downloads web product rows changed within varDiasAnt days, pairing them with local rows by
    ''' the same ID. A web row replaces the local one only when its KeyDate is later.
    ''' </summary>
    Private Function Baixa_Produtos(varDiasAnt As Integer) As Boolean
        Dim varSqlWeb As String
        Dim varLinha As Integer

        AddLogTXT(" ---- Início atualização produtos ---- ")
        vgADOComWeb.OpenBD("GestorNet")
        varSqlWeb = "Select * from produtos where keydate > '" & Format(Date.Now.AddDays(varDiasAnt * -1), "yyyy-MM-dd") & "' Order by Id"
        Dim vTableWeb As DataTable = vgADOComWeb.FillTable(varSqlWeb)
        If IsNothing(vTableWeb) = True Then Return False

        Dim varRowWeb As DataRow
        For varLinha = 0 To (vTableWeb.Rows.Count - 1)
            varRowWeb = vTableWeb.Rows(varLinha)
            lblStatus.Text = "Atualizando produtos... " & vTableWeb.Rows.Count - 1 - varLinha
            Application.DoEvents()
            Dim varRowLocal As DataRow
            varRowLocal = vgADOComLoc.FindRow("Produtos", "ID = '" & SqlTexto(varRowWeb("ID")) & "'")
            If vgADOComLoc.vIDNew = False Then
                ' An equal or later local KeyDate means the local copy wins, and the row is
                ' skipped.
                If varRowLocal("KeyDate") = varRowWeb("KeyDate") Then
                    Continue For
                ElseIf varRowLocal("KeyDate") > varRowWeb("KeyDate") Then
                    Continue For
                End If
                AddLogTXT(" - Baixando produtos.. " & varRowWeb("Id"))
                AddLogArqTXT(" - Baixando produtos.. " & varRowWeb("Id"), "")
            Else
                AddLogTXT(" - Incluindo produtos.. " & varRowWeb("Id"))
                AddLogArqTXT(" - Incluindo produtos.. " & varRowWeb("Id"), "")
            End If
            Dim varRowId As Integer

            ' A web product without CodigoProduto gets one made from its id, padded to six digits,
            ' so id 42 becomes "000042". The call then returns False, leaving the remaining rows
            ' for a later run.
            If varRowWeb("CodigoProduto").ToString = "" Then
                AddLogArqTXT(" **ERRO** CodigoProduto Null " & varRowWeb("Id"), "")
                Dim varSql As String = "Update Produtos Set CodigoProduto = RIGHT(concat('000000',id),6) Where id = '" & SqlTexto(varRowWeb("ID")) & "'"
                vgADOComWeb.Comando_SQL(varSql, False)
                Return False
            End If

            ' Copies the shared columns. UCusto_NotaFiscalGeral and every column containing "_"
            ' plus this store's code stay local, such as this store's stock. A local column whose
            ' name differs from the web column at the same position ends the call with False.
            For I = 0 To vgADOComLoc.vDataSet.Columns.Count - 1
                If vgADOComLoc.vDataSet.Columns(I).ColumnName = "UCusto_NotaFiscalGeral" Then
                    Continue For
                ElseIf InStr(vgADOComLoc.vDataSet.Columns(I).ColumnName, "_" & vgEmpresaCodigo) = False Then
                    Dim varComp As String
                    varComp = vgADOComLoc.vDataSet.Columns(I).ColumnName
                    If vgADOComLoc.vDataSet.Columns(I).ColumnName <> vgADOComWeb.vDataSet.Columns(I).ColumnName Then
                        AddLogArqTXT(" **ERRO** Coluna nome... " & vgADOComLoc.vMessage, "")
                        Return False
                    End If
                    varRowLocal(varComp) = varRowWeb(varComp)
                Else

                End If
                ' Id_Chave is given a fresh GeraBigKey value after the copy loop has filled the
                ' row.
                If vgADOComLoc.vDataSet.Columns(I).ColumnName = "Id_Chave" Then
                    varRowLocal(I) = GeraBigKey()
                End If
            Next

            If vgADOComLoc.UpdateRow(Nothing) = False Then
                AddLogArqTXT(" **ERRO** Gravando... " & vgADOComLoc.vMessage, "")
            Else
                ' When the save gave the row a different local id, the id is rewritten to the web
                ' ID, so the next run finds the same pair by ID.
                varRowId = vgADOComLoc.GetRowID()
                If varRowId <> varRowWeb("ID") Then
                    vgADOComLoc.Comando_SQL("update produtos set id = '" & SqlTexto(varRowWeb("ID")) & "' where id = '" & varRowId & "' ", False)
                    AddLogArqTXT(" **ERRO** Diferença de ID's web x local " & varRowWeb("Id"), "")
                End If

            End If

        Next
        AddLogTXT(" ---- Fim atualização produtos ---- ")
        lblStatus.Text = "OK"
        Return True
    End Function

    ''' <summary>
    ''' Sends this store's cost, sale price and stock for products that already exist on the web.
    ''' New local products are skipped. A web row is updated only when the local KeyDate is later
    ''' and one of those three values differs.
    ''' </summary>
    Private Function Envia_Produtos(varDiasAnt As Integer) As Boolean
        Dim varSqlLocal As String
        Dim varLinha As Integer

        AddLogTXT(" ---- Início envio produtos ---- ")
        vgADOComWeb.OpenBD("GestorNet")
        varSqlLocal = "Select * from produtos where keydate > '" & Format(Date.Now.AddDays(varDiasAnt * -1), "yyyy-MM-dd") & "' Order by Id"
        Dim vTableLocal As DataTable = vgADOComLoc.FillTable(varSqlLocal)
        If IsNothing(vTableLocal) = True Then Return False

        Dim varRowLocal As DataRow
        For varLinha = 0 To (vTableLocal.Rows.Count - 1)
            varRowLocal = vTableLocal.Rows(varLinha)
            lblStatus.Text = "Atualizando preços web... " & vTableLocal.Rows.Count - 1 - varLinha
            Application.DoEvents()
            Dim varRowWeb As DataRow
            varRowWeb = vgADOComWeb.FindRow("Produtos", "ID = '" & varRowLocal("ID") & "'")
            Dim varAtualizar As Boolean = False
            If vgADOComWeb.vIDNew = False Then
                If varRowLocal("KeyDate") = varRowWeb("KeyDate") Then
                    Continue For
                ElseIf varRowLocal("KeyDate") < varRowWeb("KeyDate") Then
                    Continue For
                End If
                If varRowLocal("UCusto_NotaFiscalGeral").ToString <> varRowWeb("UCusto_NotaFiscalGeral").ToString Then varAtualizar = True
                If varRowLocal("PrecoVenda").ToString <> varRowWeb("PrecoVenda").ToString Then varAtualizar = True
                If varRowLocal("EstQuantidade_" & vgEmpresaCodigo).ToString <> varRowWeb("EstQuantidade_" & vgEmpresaCodigo).ToString Then varAtualizar = True
                If varAtualizar = False Then Continue For

                AddLogTXT(" - Enviando preço venda / custos / estoque... " & varRowLocal("Id"))
                AddLogArqTXT(" - Enviando preço venda / custos / estoque... " & varRowLocal("Id"), "")
            Else
                Continue For
            End If
            varRowWeb("EstQuantidade_" & vgEmpresaCodigo) = varRowLocal("EstQuantidade_" & vgEmpresaCodigo)
            varRowWeb("UCusto_NotaFiscalGeral") = varRowLocal("UCusto_NotaFiscalGeral")
            varRowWeb("PrecoVenda") = varRowLocal("PrecoVenda")

            ' The first failed web save ends the call with False, and the remaining rows wait for
            ' the next run.
            If vgADOComWeb.UpdateRow(Nothing) = False Then Return False

        Next
        AddLogTXT(" ---- Fim envio produtos ---- ")
        lblStatus.Text = "OK"
        Return True
    End Function

    ''' <summary>
    ''' Inserts local produtos_precos rows changed within varDiasAnt days whose BigKey is not yet on
    ''' the web. Rows already there are never updated, and the save result is not checked.
    ''' </summary>
    Private Function Envia_Precos(varDiasAnt As Integer) As Boolean
        Dim varSqlLocal As String
        Dim varLinha As Integer


        AddLogTXT(" ---- Início envio preços alterados ---- ")
        vgADOComWeb.OpenBD("GestorNet")
        varSqlLocal = "Select * from produtos_precos where DataAlteracao > '" & Format(Date.Now.AddDays(varDiasAnt * -1), "yyyy-MM-dd") & "' Order by Id"
        Dim vTableLocal As DataTable = vgADOComLoc.FillTable(varSqlLocal)
        If IsNothing(vTableLocal) = True Then Return False

        Dim varRowLocal As DataRow
        For varLinha = 0 To (vTableLocal.Rows.Count - 1)
            varRowLocal = vTableLocal.Rows(varLinha)
            lblStatus.Text = "Atualizando preços alterados web... " & vTableLocal.Rows.Count - 1 - varLinha
            Application.DoEvents()
            Dim varRowWeb As DataRow
            varRowWeb = vgADOComWeb.FindRow("produtos_precos", "BigKey = '" & varRowLocal("BigKey") & "'")
            If vgADOComWeb.vIDNew = True Then
                AddLogTXT(" - Enviando preços alterados web... " & varRowLocal("Id"))
                AddLogArqTXT(" - Enviando preços alterados web... " & varRowLocal("Id"), "")
                For I = 0 To vgADOComLoc.vDataSet.Columns.Count - 1
                    If vgADOComLoc.vDataSet.Columns(I).ColumnName = "Id" Then
                        Continue For
                    End If

                    ' Copies by column position, with Id left out, so both tables need the same
                    ' column order.
                    varRowWeb(I) = varRowLocal(I)
                Next

                vgADOComWeb.UpdateRow(Nothing)
            Else
                Continue For
            End If

        Next
        AddLogTXT(" ---- Fim envio preços alterados ---- ")
        lblStatus.Text = "OK"
        Return True
    End Function

    ''' <summary>
    ''' Walks local contas_rp rows whose KeyDate is within varDiasAnt days. It gives a new BigKey to
    ''' rows that have none and whose SKey does not contain "Web", so rows that came down from the
    ''' web are left alone.
    ''' </summary>
    Private Function Envia_ContasRP(varDiasAnt As Integer) As Boolean
        Dim varSqlLocal As String
        Dim varLinha As Integer


        AddLogTXT(" ---- Início envio Contas R/P ---- ")
        vgADOComWeb.OpenBD("GestorNet")
        varSqlLocal = "Select * from contas_rp where keydate > '" & Format(Date.Now.AddDays(varDiasAnt * -1), "yyyy-MM-dd") & "' Order by Id"
        Dim vTableLocal As DataTable = vgADOComLoc.FillTable(varSqlLocal)
        If IsNothing(vTableLocal) = True Then Return False

        Dim varRowLocal As DataRow
        For varLinha = 0 To (vTableLocal.Rows.Count - 1)
            varRowLocal = vTableLocal.Rows(varLinha)
            lblStatus.Text = "Atualizando contas na web... " & vTableLocal.Rows.Count - 1 - varLinha
            Application.DoEvents()

            Dim varBigKeyOrig As String
            varBigKeyOrig = ""
            If varRowLocal("BigKey").ToString = "" And varRowLocal("SKey").ToString.Contains("Web") = False Then
                varBigKeyOrig = GeraBigKey()

                AddLogTXT(" - Corrigindo falta de BKey... " & varRowLocal("Id"))
                Application.DoEvents()
                vgADOComLoc.Comando_SQL("Update Contas_rp set BigKey = '" & varBigKeyOrig & "' where id = '" & varRowLocal("ID") & "'", False)
            Else
                varBigKeyOrig = varRowLocal("Id").ToString & "." & varRowLocal("BigKey").ToString
            End If

        Next
        AddLogTXT(" ---- Fim envio Contas R/P ---- ")
        lblStatus.Text = "OK"
        Return True
    End Function

    ''' <summary>
    ''' Gives an SKey to up to 100 local contas_rp rows that have none, newest id first. The same
    ''' SKey is written to the web row whose BigKey is "&lt;local Id&gt;.&lt;local BigKey&gt;", so
    ''' later SKey syncs pair these rows instead of copying them again.
    ''' </summary>
    Private Function Envia_ContasRPSKey() As Boolean
        Dim varSqlLocal As String
        Dim varLinha As Integer


        AddLogTXT(" ---- Início envio Contas R/P ---- ")
        vgADOComWeb.OpenBD("GestorNet")
        varSqlLocal = "Select * from contas_rp where Skey is null Order by Id desc"
        Dim vTableLocal As DataTable = vgADOComLoc.FillTable(varSqlLocal)
        If IsNothing(vTableLocal) = True Then Return False

        Dim varRowLocal As DataRow
        For varLinha = 0 To (vTableLocal.Rows.Count - 1)
            If varLinha > 99 Then Exit For
            varRowLocal = vTableLocal.Rows(varLinha)
            lblStatus.Text = "Atualizando SKEYs na web... " & vTableLocal.Rows.Count - 1 - varLinha
            Application.DoEvents()
            Dim varSkeyOrig As String
            Dim varBigKeyOrig As String
            ' The SKey starts with the current time as yyMMddHHmmss, so every row handled in the
            ' same second shares that prefix and differs only in the GeraBigKeyString part.
            varSkeyOrig = Format(Date.Now, "yyMMddHHmmss") & "-Loc" & vgEmpresaCodigo & "-" & GeraBigKeyString(12, True)
            varBigKeyOrig = ""
            If varRowLocal("BigKey").ToString = "" Then
                Application.DoEvents()
            Else
                varBigKeyOrig = varRowLocal("Id").ToString & "." & varRowLocal("BigKey").ToString
                Dim varRowWeb As DataRow
                varRowWeb = vgADOComWeb.FindRow("Contas_rp", "BigKey = '" & varBigKeyOrig & "'")

                If vgADOComWeb.vIDNew = False And IsNothing(varRowWeb) = False Then
                    vgADOComLoc.Comando_SQL("Update contas_rp set SKey = '" & varSkeyOrig & "' Where Id = '" & varRowLocal("Id") & "' ", False)
                    vgADOComWeb.Comando_SQL("Update contas_rp set SKey = '" & varSkeyOrig & "' Where Id = '" & SqlTexto(varRowWeb("Id")) & "' ", False)
                Else
                    AddLogArqTXT(" - Nao encontrou contas para skey ... " & varBigKeyOrig, "")
                End If
            End If
        Next
        AddLogTXT(" ---- Fim envio Contas R/P ---- ")
        lblStatus.Text = "OK"
        Return True
    End Function

    ''' <summary>
    ''' Mirror of Envia_Precos: web produtos_precos rows whose BigKey is missing locally are
    ''' inserted, and existing ones are left as they are.
    ''' </summary>
    Private Function Baixa_Precos(varDiasAnt As Integer) As Boolean
        Dim varSqlWeb As String
        Dim varLinha As Integer

        AddLogTXT(" ---- Início baixar preços alterados ---- ")
        vgADOComWeb.OpenBD("GestorNet")
        varSqlWeb = "Select * from produtos_precos where DataAlteracao > '" & Format(Date.Now.AddDays(varDiasAnt * -1), "yyyy-MM-dd") & "' Order by Id"
        Dim vTableWeb As DataTable = vgADOComWeb.FillTable(varSqlWeb)
        If IsNothing(vTableWeb) = True Then Return False

        Dim varRowWeb As DataRow
        For varLinha = 0 To (vTableWeb.Rows.Count - 1)
            varRowWeb = vTableWeb.Rows(varLinha)
            lblStatus.Text = "Baixando preços alterados web... " & vTableWeb.Rows.Count - 1 - varLinha
            Application.DoEvents()
            Dim varRowLocal As DataRow
            varRowLocal = vgADOComLoc.FindRow("produtos_precos", "BigKey = '" & SqlTexto(varRowWeb("BigKey")) & "'")
            If vgADOComLoc.vIDNew = True Then
                AddLogTXT(" - Baixando preços alterados web... " & varRowWeb("Id"))
                AddLogArqTXT(" - Baixando preços alterados web... " & varRowWeb("Id"), "")
                For I = 0 To vgADOComLoc.vDataSet.Columns.Count - 1
                    If vgADOComLoc.vDataSet.Columns(I).ColumnName = "Id" Then
                        Continue For
                    End If
                    varRowLocal(I) = varRowWeb(I)
                Next

                vgADOComLoc.UpdateRow(Nothing)
            Else
                Continue For
            End If

        Next
        AddLogTXT(" ---- Fim baixar preços alterados ---- ")
        lblStatus.Text = "OK"
        Return True
    End Function


    ''' <summary>
    ''' Returns "" for Nothing or DBNull. Otherwise the value's text is escaped with
    ''' MySqlHelper.EscapeString, so it can sit between single quotes in the SQL built above.
    ''' </summary>
    Private Shared Function SqlTexto(ByVal varValor As Object) As String
        If IsNothing(varValor) OrElse IsDBNull(varValor) Then Return ""
        Return MySql.Data.MySqlClient.MySqlHelper.EscapeString(varValor.ToString)
    End Function

    ''' <summary>
    ''' Adds one timestamped line to txtLog. The TextChanged handler then trims it.
    ''' </summary>
    Private Sub AddLogTXT(ByVal varLog As String)
        txtLog.Text = txtLog.Text &
                       (Date.Now) & " " & varLog & vbCrLf
    End Sub

    Private Sub txtLog_TextChanged(sender As Object, e As EventArgs) Handles txtLog.TextChanged
        ' Keeps only the last 500 characters. Setting Text raises this event again, but by then
        ' the length is 500, so the trim does not repeat.
        If txtLog.Text.Length > 500 Then
            txtLog.Text = cFormat.Right(txtLog.Text, 500)
        End If
        ' Scrolls to the end only while the window is shown normally. A hidden or minimised log is
        ' not scrolled.
        If Me.WindowState = FormWindowState.Normal Then
            rolarTextBox()
        End If
    End Sub
    Public Sub rolarTextBox()
        txtLog.SelectionStart = txtLog.Text.Length
        txtLog.ScrollToCaret()
    End Sub

    Private Sub btnMin_Click(sender As Object, e As EventArgs) Handles btnMin.Click
        Minimizar()
    End Sub

    Private Sub Minimizar()
        ' Under Mono a change of ShowInTaskbar rebuilds the window, which raises Load again and
        ' stacks lblTitulo over the title's buttons; a hidden window has no taskbar button there.
        If Type.GetType("Mono.Runtime") Is Nothing Then Me.ShowInTaskbar = False
        ' Once hidden, the form can be brought back through NotifyIcon1 or the Logs menu item,
        ' which call Maximizar.
        Me.WindowState = FormWindowState.Minimized
        Me.Visible = False
    End Sub

    Private Sub picIcon_Click(sender As Object, e As EventArgs) Handles picIcon.Click
        LblInicio.Visible = True
    End Sub

    Private Sub PN_BtnFA1_Click(sender As Object, e As EventArgs) Handles PN_BtnFA1.Click
        ' Clicked during a tick's DoEvents, the timer is off and the tick turns it back on.
        Dim varTimerLigado As Boolean = Timer1.Enabled
        ' Disabling the button stops a second click from starting another backup while DoEvents
        ' runs inside this one.
        Timer1.Enabled = False
        PN_BtnFA1.Enabled = False
        ' Resetting the index restarts the walk through the HoraBck times from the first entry.
        ' The e-mail check at the end of the backup depends on that walk.
        varBCKHoraNum = 0
        If varModoBackUpServerGeral = "1" Then
            Efetua_BCKServidorGeral("ServerGeral")
        Else
            Efetua_BCKServidorGeral("Veltatia")
        End If
        PN_BtnFA1.Enabled = True
        Timer1.Enabled = varTimerLigado
    End Sub
    ''' <summary>
    ''' Backs up one database set per call. With *.ini files under Copias, it takes them in turn:
    ''' with three files the calls use entries 0, 1, 2, then 0 again. Without them, it uses the INI
    ''' in the application folder.
    ''' </summary>
    Private Sub Efetua_BCK()
        Dim varArq As String
        Dim varSecao As String
        Dim varServer As String
        Dim varUser As String
        Dim varSenha As String
        Dim varPasta As String
        Dim varTable As String
        Dim varTabela As String
        varSecao = "Veltatia"
        varArq = App_Path() & "\" & varSecao & ".ini"
        varPasta = "Veltatia"

        If varBCKList.Count > 0 Then
            varPasta = varBCKList(varBCKNum).ToLower.Replace(".ini", "")
            varArq = App_Path() & "\Copias\" & varBCKList(varBCKNum)
            varBCKNum += 1
            If varBCKNum > varBCKList.Count - 1 Then varBCKNum = 0
        End If

        varServer = ConfigGet(varArq, varSecao, "IPServidor", "localhost")
        varTabela = ConfigGet(varArq, varSecao, "BDCliente", "veltatia")
        ' The login and password are stored encrypted. When BDLogin is absent, the encrypted
        ' "(default)" comes back, and the built-in user and password are used.
        varUser = DesCripto(ConfigGet(varArq, varSecao, "BDLogin", Cripto("(default)")))
        varSenha = "<DB_PASSWORD>"

        If varUser <> "(default)" Then
            varSenha = DesCripto(ConfigGet(varArq, varSecao, "BDSenha", "-"))
        Else
            varUser = "<DB_USER>"
        End If

        Dim varOrigem As String
        varOrigem = App_Path() & "\Copias\Auto\" & varPasta & "\" & Format(Date.Now(), "yyyy-MM-dd")
        MKDirSub(varOrigem, False)

        ' Maps loop numbers to table names. Numbers with no name stay empty and are skipped, so a
        ' table is added by giving it a free number below 51.
        For I = 0 To 50
            varTable = ""
            If I = 1 Then varTable = "caixas"
            If I = 2 Then varTable = "caixa_demonstrativo"
            If I = 3 Then varTable = "caixa_planocontas"
            If I = 4 Then varTable = "centrocusto"


            If I = 10 Then varTable = "Clientes"
            If I = 11 Then varTable = "Clientes_contatos"
            If I = 12 Then varTable = "configpn"
            If I = 13 Then varTable = "contas_rp"

            If I = 20 Then varTable = "dfec"
            If I = 21 Then varTable = "dfei"
            If I = 22 Then varTable = "dfepdupli"
            If I = 23 Then varTable = "dfepgtos"
            If I = 24 Then varTable = "dfevol"

            If I = 25 Then varTable = "empresas"
            If I = 26 Then varTable = "fiscalc"
            If I = 27 Then varTable = "fiscali"

            If I = 30 Then varTable = "opinternac"
            If I = 31 Then varTable = "opinternai"

            If I = 32 Then varTable = "pagamentos"
            If I = 33 Then varTable = "pagamentos_formas"

            If I = 35 Then varTable = "Produtos"
            If I = 36 Then varTable = "Produtos_fornecedores"
            If I = 37 Then varTable = "Produtos_grupos"
            If I = 38 Then varTable = "Produtos_inventario"
            If I = 39 Then varTable = "Produtos_movestoquef"

            If I = 40 Then varTable = "terminais"
            If I = 41 Then varTable = "usuarios"
            If I = 42 Then varTable = "usuarios_acessos"
            If I = 43 Then varTable = "usu_funcoes"
            If I = 44 Then varTable = "usu_loghs"

            If varTable <> "" Then
                lblStatus.Text = "Copiando..." & varTable
                Application.DoEvents()
                varOrigem = App_Path() & "\Copias\Auto\" & varPasta & "\" & Format(Date.Now(), "yyyy-MM-dd") & "\Copia-" & varTable & ".SQL"
                varOrigem = App_Path() & "\Copias\Auto\" & varPasta & "\" & Format(Date.Now(), "yyyy-MM-dd") & "\Copia-Geral.SQL"
                ' Every listed table is dumped into the same Copia-Geral.SQL file in today's dated
                ' folder.
                cBancoDados.MySql_Backup(varOrigem, varServer, varUser, varSenha, varTabela, varTable, "", False)
            End If
        Next

        Dim varX As Integer
        ' Removes the folders and zips dated 15 to 30 days back. A folder older than 30 days is
        ' not reached by this loop.
        For varX = 15 To 30
            varOrigem = App_Path() & "\Copias\Auto\" & varPasta & "\" & Format(Date.Now().AddDays(varX * -1), "yyyy-MM-dd")
            Apaga_Pasta(varOrigem, True)
            Apaga_Arquivo(varOrigem & ".zip")
        Next

        varOrigem = App_Path() & "\Copias\Auto\" & varPasta & "\" & Format(Date.Now(), "yyyy-MM-dd")

        cZip.AddDirectory(varOrigem & ".zip", varOrigem, "")
        ' The status label shows the text returned by the upload, and that same text goes into the
        ' e-mail body.
        lblStatus.Text = cUploadCare.Envia_Arquivo(varOrigem & ".zip")
        Dim varMsg As String = Date.Now & " baixar:" & lblStatus.Text


        Dim varEnviaEmail As Boolean = False
        ' The e-mail always goes before a fixed date in the code. After that date it goes only
        ' when the backup runs before 8 a.m.
        If Date.Now > "07/10/2022" Then
            If Date.Now.Hour < 8 Then varEnviaEmail = True
        Else
            varEnviaEmail = True

        End If
        If varEnviaEmail = True Then
            Dim varEmail As New cEmail
            varEmail.vMail.Emitente = "contato@mailer.example"
            varEmail.vMail.Nome = "ValviZa"
            varEmail.vMail.Destinatario = "suporte@support.example"
            varEmail.vMail.Assunto = "BCK - " & varPasta
            varEmail.vMail.ConteudoHTML = varMsg
            varEmail.Enviar(5000)
        End If

        lblStatus.Text = "Concluido"
    End Sub

    ''' <summary>
    ''' Dumps every database on the server described by the INI named varTituloINI, plus the MySQL
    ''' grant tables for any source but one. It zips the hour's folder, prunes old copies, and
    ''' uploads and mails the zip only after the day's last scheduled run.
    ''' </summary>
    Private Sub Efetua_BCKServidorGeral(varTituloINI As String)
        AddLogArqTXT("-----------------------------------------------------------------------------", "bck")
        AddLogArqTXT("------- Iniciando backup : " & varTituloINI, "bck")
        lblStatus.Text = "Iniciando bck geral..."
        Application.DoEvents()

        ' Moves varBCKHoraNum to the first listed time later than now, wrapping to tomorrow's
        ' first entry. With times 08:00, 14:00 and 20:00, a run at 14:05 from index 1 stops at
        ' today 20:00. A run at 20:05 from index 2 wraps to index 0, tomorrow 08:00, and that run
        ' sends the e-mail.
        If varBCKHorarios.Count > 0 Then
            Do
                If varBCKHoraNum = varBCKHorarios.Count - 1 Then
                    varBCKHoraNum = 0
                    lblProximoBCK.Text = Data(Date.Now.AddDays(1)) & " " & varBCKHorarios(varBCKHoraNum)
                Else
                    varBCKHoraNum += 1
                    lblProximoBCK.Text = Data(Date.Now) & " " & varBCKHorarios(varBCKHoraNum)
                End If
            Loop While Date.Now > lblProximoBCK.Text
        End If

        lblStatus.Text = "carregando lista fazer..."
        Application.DoEvents()
        Carrega_listaBck()

        Dim varArq As String
        Dim varSecao As String
        Dim varServer As String
        Dim varUser As String
        Dim varSenha As String
        Dim varPasta As String
        Dim varTable As String
        varSecao = "ServidorGeral"
        varArq = App_Path() & "\" & varTituloINI & ".ini"


        ' The connection values come from the section named like the file, not from varSecao,
        ' which only names the output folder.
        varServer = ConfigGet(varArq, varTituloINI, "IPServidor", "localhost")
        varUser = ConfigGet(varArq, varTituloINI, "BDCliente", "veltatia")
        varUser = DesCripto(ConfigGet(varArq, varTituloINI, "BDLogin", Cripto("(default)")))
        varSenha = "<DB_PASSWORD>"

        If varUser <> "(default)" Then
            varSenha = DesCripto(ConfigGet(varArq, varTituloINI, "BDSenha", "-"))
        Else
            varUser = "<DB_USER>"
        End If

        lblStatus.Text = "conectando servidor..."
        Application.DoEvents()
        Dim varMyCon As New cBancoDados(varTituloINI)

        lblStatus.Text = "verificando bancos ..."
        Application.DoEvents()

        Dim vCollecao As List(Of String) = varMyCon.MySql_ShowBancosDados()

        Dim varDestinoArq As String

        ' One folder per hour under Copias\Auto\ServidorGeral, so runs in the same hour write into
        ' the same folder.
        varPasta = App_Path() & "\Copias\Auto\" & varSecao & "\" & Format(Date.Now, "yyyy-MM-dd-HH")
        ' The mysql grant tables are dumped only when the source is not the Veltatia
        ' configuration.
        If vCollecao.Count > 0 And varTituloINI.ToLower <> "veltatia" Then
            AddLogArqTXT("Arquivos configs", "bck")
            varTable = ""
            varTable = "user"
            ' All five grant tables go into one file whose name starts with ##mysql-, kept apart
            ' from the per-database files.
            varDestinoArq = varPasta & "\##mysql-" & "Copia-Geral.SQL"
            MKDirSub(varDestinoArq, False)
            cBancoDados.MySql_Backup(varDestinoArq, varServer, varUser, varSenha, "mysql", varTable, "", False)

            varTable = "db"
            cBancoDados.MySql_Backup(varDestinoArq, varServer, varUser, varSenha, "mysql", varTable, "", False)
            varTable = "tables_priv"
            cBancoDados.MySql_Backup(varDestinoArq, varServer, varUser, varSenha, "mysql", varTable, "", False)
            varTable = "columns_priv"
            cBancoDados.MySql_Backup(varDestinoArq, varServer, varUser, varSenha, "mysql", varTable, "", False)
            varTable = "procs_priv"
            cBancoDados.MySql_Backup(varDestinoArq, varServer, varUser, varSenha, "mysql", varTable, "", False)

        End If
        For Each varBancoAtual As String In vCollecao
            lblStatus.Text = "direcionando... " & varBancoAtual
            Application.DoEvents()

            ' The schema views are never dumped, and the names in lstIgnore are skipped as well.
            If varBancoAtual = "information_schema" Then Continue For

            AddLogArqTXT("Banco dados : " & varBancoAtual, "bck")
            Dim varContinuar As Boolean
            Dim I As Integer
            varContinuar = True
            For I = 0 To lstIgnore.Items.Count - 1
                If varBancoAtual = lstIgnore.Items(I) Then
                    varContinuar = False
                End If
            Next
            If varContinuar = False Then Continue For
            varTable = ""

            ' One SQL file per database, in the hour's folder.
            varDestinoArq = varPasta & "\" & varBancoAtual & "-" & "Copia-Geral.SQL"
            MKDirSub(varDestinoArq, False)

            If varMyCon.SetBancoDados(varBancoAtual) = True Then
                Dim vTabela As DataTable
                vTabela = varMyCon.MySql_ShowTabelas()

                For varLinha = 0 To vTabela.Rows.Count - 1
                    varTable = vTabela.Rows(varLinha)("Name")

                    ' These two tables are never copied, and neither is any entry whose Rows value
                    ' is not numeric.
                    If varTable = "nfe_municipios" Then Continue For
                    If varTable = "produtos_ncm" Then Continue For
                    If IsNumeric(vTabela.Rows(varLinha)("Rows")) = False Then Continue For

                    Dim varRegsCopiados As Long
                    ' Dumps the table in 5000-row chunks, counted exactly, since the status Rows is
                    ' only an estimate for InnoDB. The count is floored and the loop bound is
                    ' inclusive, so 12000 rows gives Int(2.4) = 2 and offsets 0, 5000 and 10000.
                    ' The filter "1" keeps every row and LIMIT picks the chunk.
                    varRegsCopiados = Int(varMyCon.FillTable("select count(*) from `" & varTable & "`").Rows(0)(0) / 5000)
                    For varContLoop = 0 To varRegsCopiados
                        AddLogTXT(varBancoAtual & "--Copiando -- " & varTable & " " & varContLoop * 5000)
                        AddLogArqTXT(varBancoAtual & "--Copiando -- " & varTable, "bck")
                        Application.DoEvents()
                        Dim varWhere As String
                        varWhere = "1 LIMIT " & varContLoop * 5000 & ", 5000"
                        cBancoDados.MySql_Backup(varDestinoArq, varServer, varUser, varSenha, varBancoAtual, varTable, varWhere, False)
                    Next

                Next


            End If

        Next

        Dim varX As Integer

        AddLogArqTXT("Compactando", "bck")
        AddLogTXT("--Compactando -- ")
        cZip.AddDirectory(varPasta & ".zip", varPasta, "")

        varDestinoArq = App_Path() & "\Copias\Auto\" & varSecao
        ' Unzipped hour folders are removed after two days, while the zips are kept for seven.
        Dim vListagemDir As List(Of String) = DirList(varDestinoArq, "", TipoRet.DirectoryFullName)
        For I = 0 To vListagemDir.Count - 1
            If DirInfo(vListagemDir(I)).CreationTime < Date.Now.AddDays(-2) Then
                AddLogArqTXT(" ** APAGANDO pasta antiga : " & vListagemDir(I), "bck")
                Apaga_Pasta(vListagemDir(I), True)
            End If
        Next

        Dim vFilesList As List(Of String) = DirList(varDestinoArq, "*.zip", TipoRet.FileFullName)
        For varX = 0 To vFilesList.Count - 1
            If FileInfo(vFilesList(varX)).CreationTime < Date.Now.AddDays(-7) Then
                AddLogArqTXT(" ** APAGANDO arquivo antigo : " & vFilesList(varX), "bck")
                Apaga_Arquivo(vFilesList(varX))
            End If
        Next

        ' Only the run whose schedule wrapped to tomorrow's first time, or any run when no HoraBck
        ' times exist, uploads the zip and sends the e-mail. Other runs only leave the files on
        ' disk.
        If varBCKHoraNum = 0 Then
            AddLogTXT("--Enviando -- ")
            AddLogArqTXT("Enviando e-mail", "bck")

            Dim varMSG As String
            ' The upload happens inside the message build, and its returned text becomes the
            ' download part of the body.
            varMSG = Date.Now & "   </br></br> Baixar:" & cUploadCare.Envia_Arquivo(varPasta & ".zip") & "   </br></br>"
            varMSG = varMSG & "     ->" & ASCII_Puro(lblEmpresa.Text & " - " & lblEmpresaNF.Text) & "   </br>"
            varMSG = varMSG & "    Versão : " & lblVersaoBuild.Text & "   </br></br>"
            varMSG = varMSG & "    Encaminhar:suporte "

            Dim varEmail As New cEmail
            varEmail.vMail.Emitente = "contato@mailer.example"
            varEmail.vMail.Nome = "ValviZa"
            varEmail.vMail.Destinatario = "backup@owner.example"
            varEmail.vMail.Assunto = "BCK - " & varSecao
            If varTituloINI.ToLower = "veltatia" Then
                ' For the Veltatia source, the subject names the company and is cut to 40
                ' characters.
                varEmail.vMail.Assunto = "BCK - " & cFormat.Left(ASCII_Puro(lblEmpresaNF.Text & " - " & lblEmpresa.Text), 40)
            End If
            varEmail.vMail.ConteudoHTML = varMSG
            varEmail.Enviar(5000)
        Else
            AddLogArqTXT("Sem envio do e-mail", "bck")
        End If

        AddLogArqTXT("Backup finalizado", "bck")
        AddLogArqTXT("-----------------------------------------------------------------------------", "bck")
        lblStatus.Text = "Concluido"
    End Sub

    Private Sub LogsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LogsToolStripMenuItem.Click
        Maximizar()
    End Sub

    Private Sub SairToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SairToolStripMenuItem.Click
        Sair()
    End Sub

    Private Sub NotifyIcon1_MouseClick(sender As Object, e As MouseEventArgs) Handles NotifyIcon1.MouseClick
        If e.Button = MouseButtons.Left Then
            ' Only a left click restores the window. Other buttons are left to the icon's own
            ' handling.
            Maximizar()
        End If
    End Sub

    ''' <summary>
    ''' Shows and restores the form, then docks it to the bottom-right corner of the primary
    ''' screen's working area, as the tick does.
    ''' </summary>
    Private Sub Maximizar()
        ' Left as it is under Mono, as in Minimizar.
        If Type.GetType("Mono.Runtime") Is Nothing Then Me.ShowInTaskbar = True
        Me.Visible = True
        Me.WindowState = FormWindowState.Normal
        Me.Top = Screen.PrimaryScreen.WorkingArea.Height - Me.Height
        Me.Left = Screen.PrimaryScreen.WorkingArea.Width - Me.Width
    End Sub

    Private Sub Sair()
        Dim varResposta As MsgBoxResult
        ' The second button, No, is the default, so pressing Enter does not close the app.
        varResposta = MsgBox("Confirma encerrar a execução do aplicativo SYNC?", vbQuestion + vbYesNo + vbDefaultButton2, "Confirmação")
        If varResposta = vbYes Then
            ' As in btnFechar: under Mono, End without Application.Exit leaves the process running.
            Application.Exit()
            Dispose()
            End
        End If
    End Sub

End Class
