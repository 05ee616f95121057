Imports System.IO
Imports PainelBririlix.Modelo
Imports PainelBririLix.DAL

''' <summary>
''' Conexões de banco de dados do cliente: as gravadas no banco local e a do Portal RH, que fica
''' no config.txt dos Formulários do BuddyWin.
''' </summary>
Public Class Conexao
    ''' <summary>
    ''' The context supplies DiretorioBuddyWin, which BuscaConexaoPortalRH reads.
    ''' </summary>
    Private ReadOnly _appContext As GDContext
    Private ReadOnly _conexaoDAL As New ConexaoDAL

    Public Sub New(appContext As GDContext)
        If appContext Is Nothing Then Throw New ArgumentNullException(NameOf(appContext))
        _appContext = appContext
    End Sub

    ''' <summary>
    ''' This is the constructor the dialog uses; it takes the shared singleton context.
    ''' </summary>
    Public Sub New()
        Me.New(GDContext.Instancia)
    End Sub

    Public Function BuscaConexao() As List(Of ModeloConexao)
        Return _conexaoDAL.BuscaConexao()
    End Function

    ''' <summary>
    ''' Lê as linhas ORIGEM e DESTINO de Formularios\config.txt; sem o arquivo, devolve uma
    ''' conexão vazia.
    ''' </summary>
    Public Function BuscaConexaoPortalRH() As ModeloConexaoPortalRH
        Dim conexaoRH As New ModeloConexaoPortalRH
        Dim caminho = Path.Combine(_appContext.DiretorioBuddyWin, "Formularios", "config.txt")
        If Not File.Exists(caminho) Then Return conexaoRH

        ' Each line is a pipe-separated list of key=value parts. For example,
        ' "|conexao=ORIGEM|server=srv|porta=5432|" gives the keys conexao, server and porta. Keys
        ' are lowercased and trimmed, values are trimmed, and parts without "=" are skipped. A key
        ' repeated on one line makes ToDictionary throw.
        For Each linha In File.ReadAllLines(caminho)
            Dim campos = linha.Trim("|"c, " "c).Split("|"c).Where(Function(p) p.Contains("=")).
                ToDictionary(Function(p) p.Substring(0, p.IndexOf("=")).Trim().ToLower(), Function(p) p.Substring(p.IndexOf("=") + 1).Trim())
            ' driver may come from any line, and the last one read wins. CInt throws if the value
            ' is not numeric.
            If campos.ContainsKey("driver") Then conexaoRH.tipoConexaoOrigem = CInt(campos("driver"))
            ' A line without conexao contributes only its driver.
            If Not campos.ContainsKey("conexao") Then Continue For
            ' A missing key becomes an empty string, not an error.
            Dim valor = Function(chave As String) If(campos.ContainsKey(chave), campos(chave), String.Empty)
            ' The conexao value is matched case-insensitively. Values other than ORIGEM and
            ' DESTINO are ignored, and a later line of the same kind overwrites the earlier
            ' fields.
            Select Case campos("conexao").ToUpper()
                Case "ORIGEM"
                    conexaoRH.servidorOrigem = valor("server")
                    conexaoRH.portaOrigem = valor("porta")
                    conexaoRH.usuarioOrigem = valor("usuario")
                    conexaoRH.senhaOrigem = valor("senha")
                    conexaoRH.bancoDadosOrigem = valor("bancodados")
                Case "DESTINO"
                    conexaoRH.servidorDestino = valor("server")
                    conexaoRH.portaDestino = valor("porta")
                    conexaoRH.usuarioDestino = valor("usuario")
                    conexaoRH.senhaDestino = valor("senha")
                    conexaoRH.bancoDadosDestino = valor("bancodados")
            End Select
        Next
        Return conexaoRH
    End Function

    Public Sub ExcluiConexao(id As Integer)
        _conexaoDAL.ExcluiConexao(id)
    End Sub

    Public Sub GravaConexao(conexao As ModeloConexao)
        _conexaoDAL.GravaConexao(conexao)
    End Sub
End Class
