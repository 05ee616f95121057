Imports Newtonsoft.Json

''' <summary>
''' Verificação de nova versão do painel; RespostaVersaoAPI é a versão disponível que a API
''' informa.
''' </summary>
Public Class VerificacaoVersaoService
    Public Class RespostaVersaoAPI
        <JsonProperty("versao_disponivel")>
        Public Property VersaoDisponivel As String
        <JsonProperty("tipo_atualizacao")>
        Public Property TipoAtualizacao As String
        <JsonProperty("estimativa_minutos")>
        Public Property EstimativaMinutos As Integer
        <JsonProperty("url_pacote")>
        Public Property UrlPacote As String
        <JsonProperty("uuid")>
        Public Property Uuid As String
    End Class
End Class
