''' <summary>
''' Verificação de nova versão do painel; RespostaVersaoAPI é a versão disponível que a API
''' informa.
''' </summary>
Public Class VerificacaoVersaoService
    Public Class RespostaVersaoAPI
        Public Property VersaoDisponivel As String
        Public Property TipoAtualizacao As String
        Public Property EstimativaMinutos As Integer
        Public Property UrlPacote As String
        Public Property Uuid As String
    End Class
End Class
