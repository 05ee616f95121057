' Maps the atualizacoes table and is also the JSON shape of an update description, so one object
' can be read from JSON and saved as a row. Where the names differ, JSON wins on input: for
' example, Versao is read from "versao_disponivel".
Imports System.ComponentModel.DataAnnotations.Schema
Imports Newtonsoft.Json

Namespace Entity
<Table("atualizacoes")>
Public Class Versao
    <Column("id")>
    <JsonProperty("id")>
    Public Property Id As Integer?

    <Column("verao")>
    <JsonProperty("versao_disponivel")>
    Public Property Versao As String

    <Column("uuid")>
    <JsonProperty("uuid")>
    Public Property Uuid As String

    <Column("detalhes")>
    <JsonProperty("detalhes")>
    Public Property Detalhes As String

    <Column("tipo_atualizacao")>
    <JsonProperty("tipo_atualizacao")>
    Public Property TipoAtualizacao As String

    <Column("url_pacote")>
    <JsonProperty("url_pacote")>
    Public Property UrlPacote As String

    ''' <summary>
    ''' JsonIgnore keeps VersaoAtualizada and DataUltimaVerificacao out of JSON, so they live only
    ''' in the table.
    ''' </summary>
    <Column("versao_atualizada")>
    <JsonIgnore>
    Public Property VersaoAtualizada As Boolean?

    <Column("data_ultima_verificacao")>
    <JsonIgnore>
    Public Property DataUltimaVerificacao As Date?
End Class
End Namespace
