Imports System.IO
Imports System.Text
Imports PainelBririlix.Modelo
Imports PainelBririLix.DAL

''' <summary>
''' Gera o config.txt do BuddyWin com uma linha por conexão gravada no banco local.
''' </summary>
Public Class GeraConfg
    Private ReadOnly _appContext As GDContext

    Public Sub New(appContext As GDContext)
        If appContext Is Nothing Then Throw New ArgumentNullException(NameOf(appContext))
        _appContext = appContext
    End Sub

    Public Sub New()
        Me.New(GDContext.Instancia)
    End Sub

    ''' <summary>
    ''' Reescreve o arquivo inteiro, de modo que conexões excluídas também saem dele.
    ''' </summary>
    Public Sub CriarOuAdicionarConfig()
        Dim conteudo As New StringBuilder()
        For Each c In New ConexaoDAL().BuscaConexao()
            conteudo.AppendLine($"|server={c.servidor}|porta={c.porta}|usuario={c.usuario}|senha={c.senha}|bancodados={c.bancoDados}|driver=1|")
        Next
        Directory.CreateDirectory(_appContext.DiretorioBuddyWin)
        File.WriteAllText(Path.Combine(_appContext.DiretorioBuddyWin, "config.txt"), conteudo.ToString(), Encoding.UTF8)
    End Sub
End Class
