Imports PainelBririLix.DAL

''' <summary>
''' Parâmetros do BuddyWin (vacum, bkp) guardados na configuração do painel.
''' </summary>
Public Class GravaParametrosBuddyWin
    Private ReadOnly _painelDAL As New PainelDAL

    Public Sub GravaParametrosBuddyWin(parametro As String, valor As Boolean)
        _painelDAL.AtualizaParametroConfiguracao(parametro, valor)
    End Sub

    Public Function BuscaParametrosBuddyWin() As Global.PainelBririlix.Modelo.Entity.Configuracao
        Return _painelDAL.BuscaConfiguracao()
    End Function
End Class
