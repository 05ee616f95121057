' Wraps a JSON payload whose "clients" array Newtonsoft.Json deserializes into Cliente objects.
Imports Newtonsoft.Json
Imports PainelBririlix.Modelo.Entity

Public Class ValidacaoCliente
    ''' <summary>
    ''' Stays Nothing when the JSON has no "clients" key.
    ''' </summary>
    <JsonProperty("clients")>
    Public Property Clientes As List(Of Cliente)
End Class
