''' <summary>
''' Holds program-wide state: the version name and build used by update checks, terminal, company
''' and user identity, and two database connections.
''' </summary>
Module mVariaveisG
    Public vgVersaoNome As String = ""
    Public vgVersaoBuild As String = ""
    Public vgNTerminal As String = ""
    Public vgEmpresaCodigo As String = "000001"
    Public vgUsuarioNome As String = ""
    Public vgUsuarioCodigo As String = ""

    Public vgADOComLoc As cBancoDados
    Public vgADOComWeb As cBancoDados

    Public varServidorWebBool As Boolean

    Public vgEmpresaDados As mBDRaldevel.EmpresaDados
End Module
