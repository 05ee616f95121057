' A user and system pair mapped to JSON "usuario" and "sistema".
Imports Newtonsoft.Json

Public Class ConfiguracoesAtualizacaoSistemaInfo

    <JsonProperty("usuario")> Property Usuario As String = String.Empty
    <JsonProperty("sistema")> Property Sistema As String = String.Empty

End Class
