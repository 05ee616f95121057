''' <summary>
''' Process-wide agent state in Shared fields, so every reader sees the same values; all start
''' empty, zero or False except Sistema.
''' </summary>
Public Class SistemaAgenteInfo

    Public Shared Sistema As String = "BuddyWeb Agente"
    Public Shared IDEscritorio As Integer = 0
    Public Shared CnpjEscritorio As String = String.Empty
    Public Shared NomeEscritorio As String = String.Empty
    Public Shared DesabilitaNotificacao As Boolean = False
    Public Shared UsuarioBririLix As Boolean = False
    Public Shared GeraLog As Boolean = False
    Public Shared Ativo As Boolean = False

End Class
