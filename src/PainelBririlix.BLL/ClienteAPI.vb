Imports System.Configuration
Imports System.Net.Http
Imports System.Text

''' <summary>
''' Chamadas do painel à API BririLix (endereço base na configuração UrlApiBririLix). Cada uma
''' devolve (IsSuccessStatusCode como texto, corpo da resposta).
''' </summary>
Public Class ClienteAPI
    ''' <summary>
    ''' This is the response body returned when the request throws, for example when there is no
    ''' network.
    ''' </summary>
    Private Const MensagemServidorNaoEncontrado As String = "Servidor de autenticação não encontrado, verifique sua conexão com a internet ou entre em contato com o suporte BririLix"

    Public Function AutenticaUsuarioDia(credenciais As Object) As (String, String)
        Return PostAPI("/authDia", credenciais)
    End Function

    Public Function AutenticaUsuario(credenciais As Object) As (String, String)
        Return PostAPI("/auth", credenciais)
    End Function

    Public Function ResetSenhaUsuarioPainel(credenciais As Object) As (String, String)
        Return PostAPI("/auth/resetSenha", credenciais)
    End Function

    ''' <summary>
    ''' These take JSON text. PostAPI converts its argument with CStr, so the Object overloads above
    ''' also need a string to reach the server.
    ''' </summary>
    Public Function ValidaSerialInstalacao(json As String) As (String, String)
        Return PostAPI("/serial/valida", json)
    End Function

    Public Function AutenticaSerialInstalacao(json As String) As (String, String)
        Return PostAPI("/serial/autentica", json)
    End Function

    Public Function ValidaNaAPIASucessoInstalacao(json As String) As (String, String)
        Return PostAPI("/serial/sucessoInstalacao", json)
    End Function

    Public Function ValidarSerialAcesso(json As String) As (String, String)
        Return PostAPI("/serial/acesso", json)
    End Function

    ''' <summary>
    ''' O corpo já vem serializado em JSON. Sem resposta do servidor, devolve ("False", aviso).
    ''' </summary>
    Private Shared Function PostAPI(caminho As String, json As Object) As (String, String)
        Try
            ' TLS 1.2 is set for the whole process before every request.
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            Using client As New HttpClient()
                Dim conteudo As New StringContent(CStr(json), Encoding.UTF8, "application/json")
                ' The trailing slash of the configured base is removed first, so a base ending in
                ' "/" plus "/auth" yields one slash. Result blocks the calling thread until the
                ' response arrives.
                Using resposta As HttpResponseMessage = client.PostAsync(ConfigurationManager.AppSettings("UrlApiBririLix").TrimEnd("/"c) & caminho, conteudo).Result
                    ' Non-success status codes still return their body, with "False" as the first
                    ' item. Callers compare that first item as text.
                    Return (resposta.IsSuccessStatusCode.ToString(), resposta.Content.ReadAsStringAsync().Result)
                End Using
            End Using
        Catch ex As Exception
            ' Any exception ends up as "False" with this fixed message, so callers cannot tell the
            ' causes apart. That includes a missing config key, a network failure or a body that
            ' is not a string.
            Return (False.ToString(), MensagemServidorNaoEncontrado)
        End Try
    End Function
End Class
