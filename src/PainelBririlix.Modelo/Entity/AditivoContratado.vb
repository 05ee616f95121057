' Maps a row of table aditivo_contratado via data annotations, with camel-case JSON names on all
' columns but Id.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports Newtonsoft.Json

Namespace Entity

    <Table("aditivo_contratado")>
    Public Class AditivoContratado
        ''' <summary>
        ''' Without JsonProperty, Id is serialized under its own name.
        ''' </summary>
        <Key>
        <Column("id")>
        Public Property Id As Integer

        ''' <summary>
        ''' Non-key columns have no default and stay Nothing until set.
        ''' </summary>
        <Column("nome_aditivo")>
        <JsonProperty("nomeAditivo")>
        Public Property NomeAditivo As String

        <Column("produto")>
        <JsonProperty("produto")>
        Public Property Produto As String

        <Column("menu_key")>
        <JsonProperty("menuKey")>
        Public Property MenuKey As String

        <Column("situacao")>
        <JsonProperty("situacao")>
        Public Property Situacao As String

        <Column("codigo_produto")>
        <JsonProperty("codigoProduto")>
        Public Property CodigoProduto As String
    End Class
End Namespace
