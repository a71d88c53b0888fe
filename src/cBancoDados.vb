''' <summary>
''' MySQL access for one server and database, read from &lt;App_Path&gt;\&lt;title&gt;.ini. Every
''' call opens the connection first when it is closed. FindRow keeps the row it returns, and
''' UpdateRow saves that row.
''' </summary>
Public Class cBancoDados
    Public vADOComLoc As New MySql.Data.MySqlClient.MySqlConnection
    Public vDataSet As DataTable
    Public vIDNew As Boolean
    Public vRowNew As vRowRet
    Public vMessage As String = ""

    Private vServidor As String
    Private vBanco As String
    Private vUsuario As String
    Private vSenha As String

    Private vTabela As String
    Private vRow As DataRow
    Private vRowID As Long

    ''' <summary>Nothing or "" reads ValviZa.ini.</summary>
    Public Sub New(ByVal varTitulo As String)
        If String.IsNullOrEmpty(varTitulo) Then varTitulo = "ValviZa"
        LeConfig(varTitulo)
    End Sub

    ''' <summary>
    ''' The settings as Efetua_BCK reads them: BDLogin "(default)" gives the built-in login.
    ''' </summary>
    Private Sub LeConfig(ByVal varTitulo As String)
        Dim varArq As String = App_Path() & "\" & varTitulo & ".ini"
        vServidor = ConfigGet(varArq, varTitulo, "IPServidor", "localhost")
        vBanco = ConfigGet(varArq, varTitulo, "BDCliente", "veltatia")
        vUsuario = DesCripto(ConfigGet(varArq, varTitulo, "BDLogin", Cripto("(default)")))
        vSenha = "<DB_PASSWORD>"
        If vUsuario <> "(default)" Then
            vSenha = DesCripto(ConfigGet(varArq, varTitulo, "BDSenha", "-"))
        Else
            vUsuario = "<DB_USER>"
        End If
    End Sub

    ''' <summary>Opens the server connection, without a database; False with vMessage on failure.</summary>
    Private Function Conecta() As Boolean
        If vADOComLoc.State = ConnectionState.Open Then Return True
        Try
            vADOComLoc.Close()
            vADOComLoc.ConnectionString = New MySql.Data.MySqlClient.MySqlConnectionStringBuilder With {
                .Server = vServidor, .UserID = vUsuario, .Password = vSenha, .SslMode = MySql.Data.MySqlClient.MySqlSslMode.Disabled}.ConnectionString
            vADOComLoc.Open()
            Return True
        Catch ex As Exception
            vMessage = ex.Message
            vADOComLoc.Close()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens the connection when it is not open, with this object's settings for "" and with
    ''' &lt;varTitulo&gt;.ini otherwise, and selects the database. A failure leaves it Closed.
    ''' </summary>
    Public Sub OpenBD(Optional ByVal varTitulo As String = "")
        If vADOComLoc.State = ConnectionState.Open Then Exit Sub
        If varTitulo <> "" Then LeConfig(varTitulo)
        If Conecta() = False Then Exit Sub
        If SetBancoDados(vBanco) = False Then vADOComLoc.Close()
    End Sub

    Public Function SetBancoDados(ByVal varBanco As String) As Boolean
        If Conecta() = False Then Return False
        Try
            vADOComLoc.ChangeDatabase(varBanco)
            Return True
        Catch ex As Exception
            vMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>The result, also kept in vDataSet; Nothing on failure.</summary>
    Public Function FillTable(ByVal varSql As String) As DataTable
        vDataSet = Nothing
        OpenBD()
        Try
            Dim vTable As New DataTable()
            Using vAdapter As New MySql.Data.MySqlClient.MySqlDataAdapter(varSql, vADOComLoc)
                vAdapter.Fill(vTable)
            End Using
            vDataSet = vTable
        Catch ex As Exception
            vMessage = ex.Message
        End Try
        Return vDataSet
    End Function

    ''' <summary>
    ''' With a where clause: the first row of varTabela that matches it (vIDNew False), else a new
    ''' row of that table (vIDNew True); "+" always gives a new row. Without one: the first row of
    ''' the whole SELECT in varTabela, or Nothing with vIDNew True. Nothing and vRowNew Erro on
    ''' failure.
    ''' </summary>
    Public Function FindRow(ByVal varTabela As String, Optional ByVal varWhere As String = Nothing) As DataRow
        Dim varSql As String = varTabela
        vRow = Nothing
        vIDNew = True
        vRowNew = vRowRet.Erro
        If varWhere IsNot Nothing Then
            vTabela = varTabela
            varWhere = varWhere.Trim().TrimEnd(";"c)
            If varWhere = "+" Then varWhere = "1 = 0"
            varSql = "select * from " & varTabela & " where " & varWhere
        End If
        If IsNothing(FillTable(varSql)) Then Return Nothing

        If vDataSet.Rows.Count > 0 Then
            vRow = vDataSet.Rows(0)
            vIDNew = False
            vRowNew = vRowRet.Existe
            If vDataSet.Columns.Contains("Id") Then vRowID = CLng(vRow("Id"))
        ElseIf varWhere IsNot Nothing Then
            vRow = vDataSet.NewRow()
            vDataSet.Rows.Add(vRow)
            vRowNew = vRowRet.Novo
            vRowID = Comando_Valor("select ifnull(max(Id), 0) from " & varTabela)
        Else
            vRowNew = vRowRet.Novo
        End If
        Return vRow
    End Function

    ''' <summary>
    ''' Saves the row of the last FindRow: a new row is inserted, with its Id when it holds one, an
    ''' existing one updated by Id in the columns that changed. False, with vMessage, on failure.
    ''' </summary>
    Public Function UpdateRow(Optional ByVal varRow As DataRow = Nothing) As Boolean
        If IsNothing(vRow) Then
            vMessage = "Nenhum registro para gravar."
            Return False
        End If
        Try
            OpenBD()
            Using vCmd As New MySql.Data.MySqlClient.MySqlCommand() With {.Connection = vADOComLoc}
                Dim vCampos As New List(Of String)
                For Each vColuna As DataColumn In vDataSet.Columns
                    If vColuna.ColumnName.ToLower = "id" AndAlso Not vIDNew Then Continue For
                    If vIDNew Then
                        If IsDBNull(vRow(vColuna)) Then Continue For
                    ElseIf Equals(vRow(vColuna, DataRowVersion.Original), vRow(vColuna)) Then
                        Continue For
                    End If
                    vCampos.Add(vColuna.ColumnName)
                    vCmd.Parameters.AddWithValue("@p" & vCampos.Count, vRow(vColuna))
                Next
                If vIDNew Then
                    vCmd.CommandText = "insert into " & vTabela & " (" & String.Join(", ", vCampos.Select(Function(c) "`" & c & "`")) & ") values (" &
                        String.Join(", ", vCampos.Select(Function(c, i) "@p" & (i + 1))) & ")"
                ElseIf vCampos.Count > 0 Then
                    vCmd.CommandText = "update " & vTabela & " set " &
                        String.Join(", ", vCampos.Select(Function(c, i) "`" & c & "` = @p" & (i + 1))) & " where Id = @id"
                    vCmd.Parameters.AddWithValue("@id", vRowID)
                End If
                If vCmd.CommandText <> "" Then vCmd.ExecuteNonQuery()
                If vIDNew Then
                    vRowID = vCmd.LastInsertedId
                    vRow("Id") = vRowID
                    vIDNew = False
                    vRowNew = vRowRet.Existe
                End If
            End Using
            vRow.AcceptChanges()
            Return True
        Catch ex As Exception
            vMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The Id of the row found or saved; after a FindRow with no match, the table's highest Id.
    ''' </summary>
    Public Function GetRowID() As Long
        Return vRowID
    End Function

    ''' <summary>
    ''' Runs one statement and returns the rows it changed, or the new row's id when varRetID is
    ''' True. A failing statement raises.
    ''' </summary>
    Public Function Comando_SQL(ByVal varSql As String, ByVal varRetID As Boolean) As Long
        OpenBD()
        Using vCmd As New MySql.Data.MySqlClient.MySqlCommand(varSql, vADOComLoc)
            Dim vLinhas As Long = vCmd.ExecuteNonQuery()
            If varRetID Then Return vCmd.LastInsertedId
            Return vLinhas
        End Using
    End Function

    Private Function Comando_Valor(ByVal varSql As String) As Long
        Using vCmd As New MySql.Data.MySqlClient.MySqlCommand(varSql, vADOComLoc)
            Return CLng(vCmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>The server's databases; empty, with vMessage, when it can't be reached.</summary>
    Public Function MySql_ShowBancosDados() As List(Of String)
        Dim vRet As New List(Of String)
        If Conecta() = False Then Return vRet
        Try
            Using vCmd As New MySql.Data.MySqlClient.MySqlCommand("show databases", vADOComLoc), vLeitor = vCmd.ExecuteReader()
                Do While vLeitor.Read()
                    vRet.Add(vLeitor.GetString(0))
                Loop
            End Using
        Catch ex As Exception
            vMessage = ex.Message
        End Try
        Return vRet
    End Function

    ''' <summary>SHOW TABLE STATUS of the current database (Name, Rows, ...).</summary>
    Public Function MySql_ShowTabelas() As DataTable
        If Conecta() = False Then Return New DataTable()
        Return FillTable("show table status")
    End Function

    ''' <summary>
    ''' Appends mysqldump's dump of one table, filtered by varWhere when given, to varArquivo;
    ''' varNovo True starts the file afresh. Uses the mysqldump that Autoexec installs when it is
    ''' there, else the one on the PATH. False on failure.
    ''' </summary>
    Public Shared Function MySql_Backup(ByVal varArquivo As String, ByVal varServidor As String, ByVal varUsuario As String, ByVal varSenha As String, ByVal varBanco As String, ByVal varTabela As String, ByVal varWhere As String, ByVal varNovo As Boolean) As Boolean
        Dim vDump As String = "C:\VeltaTia\P.Auxiliares\mysqldump.exe"
        If IO.File.Exists(vDump) = False Then vDump = "mysqldump"
        Dim vInfo As New ProcessStartInfo(vDump) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        vInfo.Arguments = "--host=" & Aspas(varServidor) & " --user=" & Aspas(varUsuario) & " --password=" & Aspas(varSenha)
        If varWhere <> "" Then vInfo.Arguments &= " --where=" & Aspas(varWhere)
        vInfo.Arguments &= " " & Aspas(varBanco) & " " & Aspas(varTabela)
        Try
            If varNovo Then IO.File.Delete(varArquivo)
            Using vProcesso As Process = Process.Start(vInfo), vSaida As New IO.FileStream(varArquivo, IO.FileMode.Append)
                Dim vErros = vProcesso.StandardError.ReadToEndAsync()
                vProcesso.StandardOutput.BaseStream.CopyTo(vSaida)
                vProcesso.WaitForExit()
                Return vProcesso.ExitCode = 0
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Shared Function Aspas(ByVal varTexto As String) As String
        Return """" & varTexto.Replace("\", "\\").Replace("""", "\""") & """"
    End Function
End Class
