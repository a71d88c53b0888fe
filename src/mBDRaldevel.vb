''' <summary>
''' Loads the company record from the local database into the shared vgEmpresaDados object, gives
''' this machine a terminal number cached in vgNTerminal, reports a login to a remote web service,
''' and reads or writes configuration values. Each database routine reopens vgADOComLoc and then
''' works on the row that FindRow returns. LoginVeltatia calls Empresa_Dados first so that the CNPJ
''' it sends is loaded. Config_VeltaTia2 needs PNNumeroTerminal to key terminal-specific settings,
''' while shared settings use "*".
''' </summary>
Module mBDRaldevel


#Region "BD-Raldevel"

    Sub Empresa_Dados()

        ' A fresh instance replaces the old one before the lookup, so an early exit leaves callers
        ' with the defaults rather than stale data.
        vgEmpresaDados = New EmpresaDados()

        vgADOComLoc.OpenBD("")
        Dim _Row As DataRow = vgADOComLoc.FindRow("Empresas", "Id = '1'")

        ' vIDNew means no matching row was found, so no field is read.
        If vgADOComLoc.vIDNew = True Then Exit Sub
        If vgADOComLoc.vRowNew <> vRowRet.Existe Then Exit Sub

        ' The CNPJ is taken from the CPF column.
        vgEmpresaDados.CNPJ = _Row("CPF").ToString
        vgEmpresaDados.Nome = _Row("Nome").ToString
        vgEmpresaDados.NomeFantasia = _Row("NomeFantasia").ToString
        vgEmpresaDados.CEP = _Row("CEP").ToString
        vgEmpresaDados.CRT = _Row("CRT").ToString
        vgEmpresaDados.End_Bairro = _Row("Bairro").ToString
        vgEmpresaDados.End_Complemento = _Row("Complemento").ToString
        vgEmpresaDados.End_Numero = _Row("Numero").ToString
        vgEmpresaDados.End_Rua = _Row("Endereco").ToString
        vgEmpresaDados.E_mail = _Row("E_mail").ToString

        vgEmpresaDados.InscricaoEstadual = _Row("InscricaoEstadual").ToString
        vgEmpresaDados.InscricaoMunicipal = _Row("InscricaoMunicipal").ToString
        vgEmpresaDados.Municipio = _Row("Municipio").ToString
        ' The country is fixed rather than read from the row.
        vgEmpresaDados.Pais = "Brasil"
        vgEmpresaDados.RegimeApuracao = _Row("RegimeApuracao").ToString
        vgEmpresaDados.Site = _Row("HTTP").ToString
        vgEmpresaDados.Telefone = _Row("Telefone").ToString
        vgEmpresaDados.UF = _Row("UF").ToString
        vgEmpresaDados._Apelido = _Row("ApelidoPasta").ToString

    End Sub


    Sub LoginVeltatia()

        Empresa_Dados()

        ' This call may insert a terminal row on first use.
        Dim mVarNTerminal As String = PNNumeroTerminal()
        Dim mVarWinCrypto As String = cWinInfo.GetWindowsInstalCryptography

        Dim mVarCnpjFornecedor As String = vgEmpresaDados.CNPJ
        Dim mVarUsuarioNome As String = vgUsuarioCodigo

        Try
            Dim xWSVersao As New pWSVersao.WSVersaoSoapClient

            ' The login is started without waiting for its result, and any exception is ignored,
            ' so the caller always continues. The client's channel is released once it ends.
            xWSVersao.LoginAsync(mVarCnpjFornecedor, mVarNTerminal, mVarUsuarioNome, vgVersaoNome, vgVersaoBuild, mVarWinCrypto, "").ContinueWith(Sub(t) xWSVersao.Abort())

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' The terminal number is keyed by the Windows installation value and cached after the first
    ''' call. An unknown installation gets a new row whose number is GetRowID + 1, padded to three
    ''' digits: a GetRowID of 4 gives "005", and 1000 stays "1000".
    ''' </summary>
    Function PNNumeroTerminal() As String

        If vgNTerminal <> "" Then Return vgNTerminal

        vgADOComLoc.OpenBD("")

        Dim _Row As DataRow = vgADOComLoc.FindRow("terminais", "WinCrypto = '" & cWinInfo.GetWindowsInstalCryptography & "'")

        If vgADOComLoc.vIDNew = True Then

            _Row("N_Terminal") = Format(vgADOComLoc.GetRowID + 1, "000")
            _Row("WinCrypto") = cWinInfo.GetWindowsInstalCryptography

            vgADOComLoc.UpdateRow()

        End If

        vgNTerminal = _Row("N_Terminal").ToString()
        Return vgNTerminal


    End Function


    ''' <summary>
    ''' Returns the stored value for the code, or the default when the row is new or varSET is true.
    ''' Each call that finds or creates a row stamps it and saves it, so a plain read also writes.
    ''' </summary>
    Function Config_VeltaTia2(ByVal varCodigo As String _
                               , ByVal ValorDefault As String _
                               , Optional ByVal varCfgLocal As Boolean = False _
                               , Optional ByVal varSET As Boolean = False)


        Dim mValor As String = ""
        Dim mValor_BD As String = ""


        If varCfgLocal = True Then
            mValor = PNNumeroTerminal()
        Else : mValor = "*"
        End If

        vgADOComLoc.OpenBD("")

        ' Single quotes in the code are doubled so the filter stays valid: O'B becomes O''B.
        Dim _Row As DataRow = vgADOComLoc.FindRow("configpn", _
                                          "N_Terminal = '" & mValor & "'" & _
                                          " and Codigo = '" & Replace(varCodigo, "'", "''") & "'")
        ' With no row to read or fill, the default is returned.
        If (IsNothing(_Row)) Then
            MsgBox("Erro config : " & varCodigo, MsgBoxStyle.Information, "Aviso")
            Return ValorDefault
        End If

        If vgADOComLoc.vIDNew = False Then
            mValor_BD = _Row("Valor").ToString()
        Else
            mValor_BD = ValorDefault

            _Row("N_Terminal") = mValor
            _Row("Codigo") = varCodigo
            _Row("Valor") = ValorDefault


        End If

        ' The date is stored as eight digits: year, month, day.
        _Row("DataUsuIND") = Format(Date.Now, "yyyyMMdd")


        ' varSET overwrites any existing value with the default and returns the default.
        If varSET = True Then
            mValor_BD = ValorDefault
            _Row("Valor") = ValorDefault
        End If


        vgADOComLoc.UpdateRow()

        Config_VeltaTia2 = mValor_BD


    End Function

    Class EmpresaDados

        Public _Apelido As String = ""

        Public CodigoLoja As String = "000001"

        Public Nome As String = ""
        Public NomeFantasia As String = ""
        Public CNPJ As String = ""
        Public Municipio As String = ""
        Public End_Rua As String = ""
        Public End_Numero As String = ""
        Public End_Bairro As String = ""
        Public End_Complemento As String = ""
        Public UF As String = ""
        Public Pais As String = ""
        Public Telefone As String = ""
        Public CRT As String = ""
        ''' <summary>
        ''' This field has no initializer, so it is Nothing until Empresa_Dados fills it.
        ''' </summary>
        Public RegimeApuracao As String
        Public InscricaoEstadual As String = ""
        Public InscricaoMunicipal As String = ""
        Public CEP As String = ""
        Public Fax As String = ""
        Public E_mail As String = ""
        Public Site As String = ""

    End Class


#End Region

End Module
