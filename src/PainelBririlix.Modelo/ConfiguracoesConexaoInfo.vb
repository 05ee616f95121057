' Connection settings and a task reference mapped to JSON, with the update settings nested under
' "atualizacao".
Imports System.ComponentModel.DataAnnotations
Imports Newtonsoft.Json

Public Class ConfiguracoesConexaoInfo

    <JsonProperty("servidor")> Property Servidor As String = String.Empty
    <JsonProperty("porta")> Property Porta As String = String.Empty
    <JsonProperty("senha")> Property Senha As String = String.Empty
    <JsonProperty("usuario")> Property Usuario As String = String.Empty
    <JsonProperty("banco")> Property BancoDeDados As String = String.Empty

    ''' <summary>
    ''' Stays zero when the JSON omits "id_tarefa".
    ''' </summary>
    <JsonProperty("id_tarefa")> Property id_tarefa As Int64 = 0
    <JsonProperty("tarefa")> Property tarefa As String = String.Empty

    ''' <summary>
    ''' Nothing unless the JSON carries "atualizacao".
    ''' </summary>
    <JsonProperty("atualizacao")> Property InfoAtualizacao As ConfiguracoesAtualizacaoInfo

End Class
