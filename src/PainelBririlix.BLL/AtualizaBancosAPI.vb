' Mirrors the app's stored database connections to a remote API, mapping each connection to a
' Bancosdado with its Id and descricao, serializing it with Json.NET and sending it by POST, PUT
' or DELETE. Every request carries an AccessToken header, made by encrypting the context client's
' CnpjCliente with a fixed label and URL-encoding the result. The HTTP helpers block on each call
' and return a text success flag with the body, or an empty tuple on any exception. The public
' methods discard these results.
Imports System.Net.Http
Imports System.Text
Imports Newtonsoft.Json
Imports PainelBririLix.DAL
Imports PainelBririlix.Modelo
Imports System.Web

Public Class AtualizaBancosAPI
  Private ReadOnly _appContext As GDContext
  Private ReadOnly _conectorExternoAPI As New ConectorExternoAPI
  Private ReadOnly _criptografa As New CriptografiaService

  ''' <summary>
  ''' Rejects a null context because every token is derived from _appContext.Cliente.
  ''' </summary>
  Public Sub New(appContext As GDContext)
    If appContext Is Nothing Then Throw New ArgumentNullException(NameOf(appContext))
    _appContext = appContext
  End Sub

  ''' <summary>
  ''' Falls back to the shared GDContext.Instancia.
  ''' </summary>
  Public Sub New()
    Me.New(GDContext.Instancia)
  End Sub

  ''' <summary>
  ''' Computed anew for each request, so a change to the client in the context shows up on the next
  ''' call.
  ''' </summary>
  Private Function GeraHashAuthorization() As String
    Return HttpUtility.UrlEncode(_criptografa.EncryptedDadosCliente(_appContext.Cliente.CnpjCliente, "GD-SERVICO-ATUALIZACAO"))
  End Function

  Private Function PostAPI(jsonDados As String, conectorExterno As String) As (String, String)
    Dim ContentFromResponse As String = String.Empty
    ' Because it is declared As String, the success flag holds "True" or "False" text rather than
    ' a Boolean.
    Dim isSuccessStatusCode As String = False

    Try
      System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
      Using client As New HttpClient()
        Dim ConteudoJson As New StringContent(jsonDados, Encoding.UTF8, "application/json")
        client.DefaultRequestHeaders.Add("AccessToken", GeraHashAuthorization())
        Using Response As HttpResponseMessage = client.PostAsync(conectorExterno, ConteudoJson).Result
          ContentFromResponse = Response.Content.ReadAsStringAsync.Result()
          isSuccessStatusCode = Response.IsSuccessStatusCode
        End Using
      End Using
      Return (isSuccessStatusCode, ContentFromResponse)
    Catch ex As Exception
      ' The return type is a value tuple, so Nothing gives (Nothing, Nothing) rather than a null
      ' reference, and the exception itself is dropped.
      Return Nothing
    End Try
  End Function

  Private Function DeleteAPI(json As Object, conectorExterno As String) As (String, String)
    Dim ContentFromResponse As String = String.Empty
    Dim isSuccessStatusCode As String = False

    Try
      System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
      Using client As New HttpClient()
        Dim JSONSerialize As String = JsonConvert.SerializeObject(json)
        Dim ConteudoJson As New StringContent(JSONSerialize, Encoding.UTF8, "application/json")
        client.DefaultRequestHeaders.Add("AccessToken", GeraHashAuthorization())
        ' HttpClient's DeleteAsync takes no content, so an HttpRequestMessage is built to carry
        ' the JSON body with the DELETE.
        Dim Solicitacao = New HttpRequestMessage(HttpMethod.Delete, _conectorExternoAPI.Banco) With {
        .Content = ConteudoJson
      }

        Using Response As HttpResponseMessage = client.SendAsync(Solicitacao).Result
          ContentFromResponse = Response.Content.ReadAsStringAsync.Result()
          isSuccessStatusCode = Response.IsSuccessStatusCode
        End Using
      End Using
      Return (isSuccessStatusCode, ContentFromResponse)
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Private Function PutAPI(jsonDados As String, conectorExterno As String) As (String, String)
    Dim ContentFromResponse As String = String.Empty
    Dim isSuccessStatusCode As String = False

    Try
      System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
      Using client As New HttpClient()
        client.DefaultRequestHeaders.Add("AccessToken", GeraHashAuthorization())
        Dim ConteudoJson As New StringContent(jsonDados, Encoding.UTF8, "application/json")
        Using Response As HttpResponseMessage = client.PutAsync(conectorExterno, ConteudoJson).Result
          ContentFromResponse = Response.Content.ReadAsStringAsync.Result()
          isSuccessStatusCode = Response.IsSuccessStatusCode
        End Using
      End Using
      Return (isSuccessStatusCode, ContentFromResponse)
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Sub PostBancosLista(banco As ModeloConexao)
    Dim ConexaoDAL As New ConexaoDAL
    ' Sends every stored connection in one POST as a JSON array, one element per connection with
    ' its Id and descricao. An empty store posts an empty array.
    Dim ListaConexao As List(Of ModeloConexao) = ConexaoDAL.BuscaConexao()
    Dim ListaBancoDados As New List(Of Bancosdado)

    For Each Conexao In ListaConexao
      Dim DadosBanco As New Bancosdado() With {.idBancoCliente = Conexao.Id,
                                               .descricao = Conexao.descricao}
      ListaBancoDados.Add(DadosBanco)
    Next

    Dim Lista As String = JsonConvert.SerializeObject(ListaBancoDados)
    PostAPI(Lista, _conectorExternoAPI.BancoLista)
  End Sub

  Public Sub PostBancos(banco As ModeloConexao)
    Dim ListaBancoDados As New List(Of Bancosdado)
    Dim DadosBanco As New Bancosdado() With {.idBancoCliente = banco.Id,
                                             .descricao = banco.descricao}

    ListaBancoDados.Add(DadosBanco)
  End Sub

  Public Sub DeleteBancos(id As Integer)
    ' The anonymous object serializes to a body such as {"id":7} for id = 7.
    DeleteAPI(New With {.id = id}, _conectorExternoAPI.Banco)
  End Sub

  Public Sub UpdateBancos(banco As ModeloConexao)
    Dim ListaBancoDados As New List(Of Bancosdado)
    Dim DadosBanco As New Bancosdado() With {.idBancoCliente = banco.Id,
                                             .descricao = banco.descricao}
    ' Even a single connection is wrapped in a list, so the PUT body is a one-element JSON array.
    ListaBancoDados.Add(DadosBanco)

    Dim Lista As String = JsonConvert.SerializeObject(ListaBancoDados)
    PutAPI(Lista, _conectorExternoAPI.Banco)
  End Sub


End Class
