Imports Dapper

''' <summary>
''' Cria no banco local as tabelas que ainda não existem, com o script informado.
''' </summary>
Public Class AlteraEstruturaDBDAL
    ''' <summary>
    ''' Executa o script quando a tabela não existe; com recriar, a tabela existente é excluída
    ''' antes.
    ''' </summary>
    Public Sub AlteraEstruturaTabela(nomeTabela As String, script As String, recriar As Boolean)
        Using conn = New DbManager().AbreConexaoComBanco()
            Dim existe = conn.ExecuteScalar(Of Integer)("SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = @nome", New With {.nome = nomeTabela}) > 0
            If existe AndAlso Not recriar Then Return
            If existe Then conn.Execute("DROP TABLE """ & nomeTabela.Replace("""", """""") & """")
            conn.Execute(script)
        End Using
    End Sub
End Class
