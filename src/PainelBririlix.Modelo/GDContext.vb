''' <summary>
''' Contexto da aplicação: uma única instância compartilhada com os diretórios, o cliente carregado
''' do banco local, a instalação em curso e a identificação da workstation.
''' </summary>
Public Class GDContext
    Public Shared ReadOnly Property Instancia As New GDContext

    Public ReadOnly Property DiretorioPainel As String
        Get
            Return ParametrosGlobais.DiretorioPainel
        End Get
    End Property

    Public ReadOnly Property DiretorioBuddyWin As String
        Get
            Return ParametrosGlobais.DiretorioBuddyWin
        End Get
    End Property

    Public ReadOnly Property DiretorioBuddyWeb As String
        Get
            Return ParametrosGlobais.DiretorioBuddyWeb
        End Get
    End Property

    Public Property DiretorioDoBanco As String
    Public Property Cliente As ClienteDto
    Public Property Instalacao As New InstalacaoContext
    Public Property MensagemErro As String

    Public Property WorkstationId As Integer
    Public Property ProcessadorId As String
    Public Property PlacaMaeId As String
End Class
