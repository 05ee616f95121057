Imports Newtonsoft.Json
''' <summary>
''' Utilizado para salvar as mensagens iniciais de erro e aviso e com qual departamento deve ser falado no teams.
''' </summary>
Public Class Mensagem
    ''' <summary>
    ''' JSON keys stay "erro" and "departamento" even if the properties are renamed.
    ''' </summary>
    <JsonProperty("erro")>
    Public Property Erro As String
    <JsonProperty("departamento")>
    Public Property Departamento As String
End Class
