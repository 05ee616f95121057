' One log entry; OptIn serialization writes only the three JsonProperty members.
Imports Newtonsoft.Json

<JsonObject(MemberSerialization.OptIn)>
Public Class LogInfo
    <JsonProperty("datahora")> Public Property DataHora As DateTime
    <JsonProperty("mensagem")> Public Property Mensagem As String
    <JsonProperty("status")> Public Property Status As String
End Class
