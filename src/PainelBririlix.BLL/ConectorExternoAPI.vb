Imports System.Configuration

''' <summary>
''' Endereços do serviço de lista de bancos na API BririLix (endereço base na configuração
''' UrlApiBririLix).
''' </summary>
Public Class ConectorExternoAPI
    Public ReadOnly Property BancoLista As String = UrlBase() & "/bancos/lista"
    Public ReadOnly Property Banco As String = UrlBase() & "/bancos"

    Private Shared Function UrlBase() As String
        Return ConfigurationManager.AppSettings("UrlApiBririLix").TrimEnd("/"c)
    End Function
End Class
