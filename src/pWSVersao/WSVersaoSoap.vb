' Declares a WCF SOAP service contract for a version service: checking an executable's version by
' system name, and logging in with company, terminal, user, system and key details. Each operation
' returns a string.
Imports System

Namespace pWSVersao

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="pWSVersao.WSVersaoSoap")>  _
    Public Interface WSVersaoSoap

        ''' <summary>
        ''' Uses XmlSerializer formatting with faults supported, and accepts any reply action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/VersaoExe", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function VersaoExe(ByVal SistemaNome As String) As String

        ''' <summary>
        ''' Task-based form of VersaoExe. It shares the same SOAP action, so both map to one service
        ''' operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/VersaoExe", ReplyAction:="*")>  _
        Function VersaoExeAsync(ByVal SistemaNome As String) As System.Threading.Tasks.Task(Of String)

        ''' <summary>
        ''' Takes seven string arguments and returns the service's reply as a single string.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Login", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function Login(ByVal CNPJ As String, ByVal NTerminal As String, ByVal UsuarioLogin As String, ByVal SistemaNome As String, ByVal SistemaVersao As String, ByVal ChaveCripto As String, ByVal vTexto As String) As String

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Login", ReplyAction:="*")>  _
        Function LoginAsync(ByVal CNPJ As String, ByVal NTerminal As String, ByVal UsuarioLogin As String, ByVal SistemaNome As String, ByVal SistemaVersao As String, ByVal ChaveCripto As String, ByVal vTexto As String) As System.Threading.Tasks.Task(Of String)
    End Interface

End Namespace
