' A WCF client for the WSVersao SOAP service: each operation passes its arguments unchanged to the
' channel that ClientBase creates, with no checks or conversion. The constructors only choose how
' the endpoint is found: from a named configuration entry, from that entry with a different
' address, or from a binding and address given in code. Both operations come in a blocking form
' and a Task form.
Option Strict On
Option Explicit On


Namespace pWSVersao
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class WSVersaoSoapClient
        Inherits System.ServiceModel.ClientBase(Of ValviZa.pWSVersao.WSVersaoSoap)
        Implements ValviZa.pWSVersao.WSVersaoSoap
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' endpointConfigurationName must match an endpoint name in the application's
        ''' configuration.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' The address given here overrides the one in the configuration entry, while the binding
        ''' settings still come from that entry.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration file, because both binding and address are supplied.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        Public Function VersaoExe(ByVal SistemaNome As String) As String Implements ValviZa.pWSVersao.WSVersaoSoap.VersaoExe
            Return MyBase.Channel.VersaoExe(SistemaNome)
        End Function
        
        Public Function VersaoExeAsync(ByVal SistemaNome As String) As System.Threading.Tasks.Task(Of String) Implements ValviZa.pWSVersao.WSVersaoSoap.VersaoExeAsync
            Return MyBase.Channel.VersaoExeAsync(SistemaNome)
        End Function
        
        Public Function Login(ByVal CNPJ As String, ByVal NTerminal As String, ByVal UsuarioLogin As String, ByVal SistemaNome As String, ByVal SistemaVersao As String, ByVal ChaveCripto As String, ByVal vTexto As String) As String Implements ValviZa.pWSVersao.WSVersaoSoap.Login
            ' The seven strings go to the service in the order given, and its string reply is
            ' returned as is.
            Return MyBase.Channel.Login(CNPJ, NTerminal, UsuarioLogin, SistemaNome, SistemaVersao, ChaveCripto, vTexto)
        End Function
        
        Public Function LoginAsync(ByVal CNPJ As String, ByVal NTerminal As String, ByVal UsuarioLogin As String, ByVal SistemaNome As String, ByVal SistemaVersao As String, ByVal ChaveCripto As String, ByVal vTexto As String) As System.Threading.Tasks.Task(Of String) Implements ValviZa.pWSVersao.WSVersaoSoap.LoginAsync
            Return MyBase.Channel.LoginAsync(CNPJ, NTerminal, UsuarioLogin, SistemaNome, SistemaVersao, ChaveCripto, vTexto)
        End Function
    End Class
End Namespace
