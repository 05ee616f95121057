''' <summary>
''' Holds the connection settings for a source and a destination database: server, port, user,
''' password and database name for each side. Only the source side has an integer connection type.
''' </summary>
Public Class ModeloConexaoPortalRH

    Public Property servidorOrigem As String
    Public Property portaOrigem As String
    Public Property usuarioOrigem As String
    Public Property senhaOrigem As String
    Public Property bancoDadosOrigem As String
    Public Property tipoConexaoOrigem As Integer

    Public Property servidorDestino As String
    Public Property portaDestino As String
    Public Property usuarioDestino As String
    Public Property senhaDestino As String
    Public Property bancoDadosDestino As String

End Class
