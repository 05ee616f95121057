Imports System.Data.SQLite
Imports PainelBririlix.Modelo

''' <summary>
''' Classe responsável por gerenciar e conferir os parametros para conectar na base de dados
''' </summary>
Public Class DbManager

    Private ReadOnly _appContext As GDContext
    Private ReadOnly connectionString As String

    Shared Sub New()
        ' Runs once per process before DbManager is first used. It sets Dapper globally, so a
        ' column such as data_criacao fills a property named DataCriacao.
        Dapper.DefaultTypeMap.MatchNamesWithUnderscores = True
    End Sub


    ''' <summary>
    ''' Construtor da classe DbManager.
    ''' </summary>
    ''' <param name="appContext">Contexto da Aplicação</param>
    Public Sub New(ByVal appContext As GDContext)
        If appContext Is Nothing Then Throw New ArgumentNullException("appContext")
        _appContext = appContext
        ' The directory path is concatenated unquoted into the connection string; Version=3
        ' selects the SQLite 3 file format.
        connectionString = "Data Source=" & _appContext.DiretorioDoBanco & ";Version=3;"
    End Sub

    '''<inheritdoc/>
    Public Sub New()
        ' Falls back to the shared application context.
        Me.New(GDContext.Instancia)
    End Sub

    ''' <summary>
    ''' Abre uma conexão com o banco SQLite.
    ''' </summary>
    ''' <returns>Objeto de conexão.</returns>
    Public Function Conectar() As SQLiteConnection
        Try
            Dim connection As SQLiteConnection = New SQLiteConnection(connectionString)
            ' The caller owns the open connection and must close or dispose it.
            connection.Open()
            Return connection
        Catch ex As Exception
            Throw New Exception("Falha ao abrir a conexão com o banco de dados.", ex)
        End Try

    End Function

    ''' <summary>
    ''' Cria e retorna uma instância de conexão, verificando se ela está aberta. 
    ''' </summary>
    ''' <returns>SQLiteConnection, a conexão com o banco de dados.</returns>
    Public Function AbreConexaoComBanco() As SQLiteConnection
        Dim connection As SQLiteConnection = Conectar()
        If connection.State = ConnectionState.Open Then
            Return connection
        Else
            Throw New Exception("Falha ao abrir a conexão com o banco de dados.")
        End If
    End Function

    ''' <summary>
    ''' Fecha a conexão, se estiver aberta.
    ''' </summary>
    ''' <param name="connection"></param>
    Public Sub FechaConexaoComBanco(connection As SQLiteConnection)
        ' Closing is skipped when the connection is not open; connection must not be Nothing.
        If connection.State = ConnectionState.Open Then
            connection.Close()
        End If
    End Sub

End Class
