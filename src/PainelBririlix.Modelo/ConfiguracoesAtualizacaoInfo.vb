' Update settings mapped to lowercase JSON keys; Status is never serialized and starts as
' Pendente.
Imports Newtonsoft.Json

Public Class ConfiguracoesAtualizacaoInfo

    <JsonProperty("data")> Property Data As String = String.Empty
    <JsonProperty("hora")> Property Hora As String = String.Empty
    <JsonProperty("pastainstalacao")> Property PastaInstalacao As String = String.Empty
    ''' <summary>
    ''' Left Nothing unless the JSON supplies "sistemas".
    ''' </summary>
    <JsonProperty("sistemas")> Property ListInfoSistema As List(Of ConfiguracoesAtualizacaoSistemaInfo)
    <JsonIgnore> Property Status As EnuStatusAcao = EnuStatusAcao.Pendente

End Class
