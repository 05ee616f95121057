' Plain classes for Newtonsoft.Json: the root holds a "versoes" array, and each entry in it
' carries a version, date, title and list of items.
Imports Newtonsoft.Json

Namespace Entity
Public Class ReleaseNotesEntry
    <JsonProperty("versao")>
    Public Property Versao As String

    <JsonProperty("data")>
    Public Property Data As String

    <JsonProperty("titulo")>
    Public Property Titulo As String

    ''' <summary>
    ''' Stays Nothing when the JSON has no "itens".
    ''' </summary>
    <JsonProperty("itens")>
    Public Property Itens As List(Of String)
End Class

Public Class ReleaseNotesCatalogo
    <JsonProperty("versoes")>
    Public Property Versoes As List(Of ReleaseNotesEntry)
End Class
End Namespace
