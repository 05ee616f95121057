' Reports whether an update is in progress by reading the row with id 1 of the atualizacao table.
' Connections come from an injected DbManager or, when none was given, from a default one.
Imports System.Data.SQLite
Imports Dapper
Imports PainelBririlix.Modelo.Entity

''' <summary>
''' Classe responsável por verificar se há uma atualização em andamento
''' </summary>
Public Class ValidaAtualizacao
    Private ReadOnly _dbManager As DbManager

    Public Sub New(ByVal dbManager As DbManager)
        If dbManager Is Nothing Then Throw New ArgumentNullException("dbManager")
        _dbManager = dbManager
    End Sub

    Public Sub New()
        _dbManager = Nothing
    End Sub

    Private Function AbrirConexao() As SQLiteConnection
        ' A fresh DbManager is built on every call when none was injected.
        Dim gerenciador = If(_dbManager, New DbManager())
        Return gerenciador.AbreConexaoComBanco()
    End Function

    Public Function AtualizacaoEmAndamento() As Boolean
        Using connection = AbrirConexao()
            Dim resultado = connection.QueryFirstOrDefault(Of Atualizacao)("SELECT * FROM atualizacao WHERE id = 1")
            ' A missing row counts as no update.
            Return If(resultado IsNot Nothing, resultado.Atualizando, False)
        End Using
    End Function


End Class
