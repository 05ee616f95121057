''' <summary>
''' Carries one add-on record whose five string properties map to camelCase JSON keys through
''' Newtonsoft attributes; ClienteDto keeps lists of these, split into contracted and not
''' contracted.
''' </summary>
Public Class Aditivo
    <Newtonsoft.Json.JsonProperty("codigoProduto")>
    Public Property CodigoProduto As String

    <Newtonsoft.Json.JsonProperty("nomeAditivo")>
    Public Property NomeAditivo As String

    <Newtonsoft.Json.JsonProperty("produto")>
    Public Property Produto As String

    <Newtonsoft.Json.JsonProperty("menuKey")>
    Public Property MenuKey As String

    <Newtonsoft.Json.JsonProperty("situacao")>
    Public Property Situacao As String
End Class
