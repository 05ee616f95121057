Imports Dapper
Imports PainelBririlix.Modelo

''' <summary>
''' Grava, lista e exclui as conexões de banco de dados do cliente (tabela conexao).
''' </summary>
Public Class ConexaoDAL
    ''' <summary>
    ''' Each row of the conexao table becomes one ModeloConexao whose dadosConexao list holds
    ''' exactly one entry with the row's port, user, password and database and the same id. Rows
    ''' come back in id order. The edit dialog reads dadosConexao(0), so it relies on that single
    ''' entry.
    ''' </summary>
    Public Function BuscaConexao() As List(Of ModeloConexao)
        Using conn = New DbManager().AbreConexaoComBanco()
            Dim linhas = conn.Query(Of Entity.ConexaoAtualizacao)("SELECT * FROM conexao ORDER BY id").ToList()
            Return linhas.Select(Function(c) New ModeloConexao With {
                .Id = c.Id,
                .tipoConexao = c.TipoConexao,
                .descricao = c.Descricao,
                .servidor = c.Servidor,
                .dadosConexao = New List(Of DadosConexao) From {
                    New DadosConexao With {.id = c.Id, .porta = c.Porta, .usuario = c.Usuario, .senha = c.Senha, .bancoDados = c.BancoDados}
                }
            }).ToList()
        End Using
    End Function

    ''' <summary>
    ''' No id is sent, so the table assigns one and every call adds a new row. To edit, the dialog
    ''' first deletes the old row by id and then calls this.
    ''' </summary>
    Public Sub GravaConexao(conexao As ModeloConexao)
        Using conn = New DbManager().AbreConexaoComBanco()
            conn.Execute("INSERT INTO conexao (tipo_conexao, descricao, servidor, porta, usuario, senha, banco_dados) VALUES (@TipoConexao, @Descricao, @Servidor, @Porta, @Usuario, @Senha, @BancoDados)",
                         New With {.TipoConexao = conexao.tipoConexao, .Descricao = conexao.descricao, .Servidor = conexao.servidor,
                                   .Porta = conexao.porta, .Usuario = conexao.usuario, .Senha = conexao.senha, .BancoDados = conexao.bancoDados})
        End Using
    End Sub

    ''' <summary>
    ''' Removes only the row with that id. An id that is not in the table changes nothing.
    ''' </summary>
    Public Sub ExcluiConexao(id As Integer)
        Using conn = New DbManager().AbreConexaoComBanco()
            conn.Execute("DELETE FROM conexao WHERE id = @id", New With {.id = id})
        End Using
    End Sub
End Class
