/*
 * Stores and reads connection settings in the conexao table, mapping rows to Conexao through
 * Dapper. Each method opens its own connection from the injected factory and disposes it on
 * return, so calls share no connection state.
 */
using Dapper;
using PainelBririLix.Domain.Entities;
using PainelBririLix.Domain.Interfaces;
using PainelBririLix.Infrastructure.Data;

namespace PainelBririLix.Infrastructure.Repositories;

public sealed class ConexaoRepository : IConexaoRepository
{
    private readonly IDbConnectionFactory _db;
    public ConexaoRepository(IDbConnectionFactory db) => _db = db;

    public async Task<List<Conexao>> ListarAsync(CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        // Aliases map the underscored columns to PascalCase properties, and ORDER BY id keeps the
        // listing order stable.
        var rows = await conn.QueryAsync<Conexao>(new CommandDefinition(
            "SELECT id, tipo_conexao AS TipoConexao, descricao, servidor, porta, usuario, senha, banco_dados AS BancoDados FROM conexao ORDER BY id",
            cancellationToken: ct));
        return rows.AsList();
    }

    public async Task<int> InserirAsync(Conexao c, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        // The insert and last_insert_rowid run on the same connection, so the returned int is the
        // new row's id.
        return await conn.ExecuteScalarAsync<int>(new CommandDefinition(
            @"INSERT INTO conexao (tipo_conexao, descricao, servidor, porta, usuario, senha, banco_dados)
VALUES (@TipoConexao, @Descricao, @Servidor, @Porta, @Usuario, @Senha, @BancoDados);
SELECT last_insert_rowid();", c, cancellationToken: ct));
    }

    public async Task AtualizarAsync(Conexao c, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        // Matches rows on c.Id; an id with no row updates nothing and raises no error.
        await conn.ExecuteAsync(new CommandDefinition(
            @"UPDATE conexao
SET tipo_conexao = @TipoConexao, descricao = @Descricao, servidor = @Servidor,
    porta = @Porta, usuario = @Usuario, senha = @Senha, banco_dados = @BancoDados
WHERE id = @Id", c, cancellationToken: ct));
    }

    public async Task ExcluirAsync(int id, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        // Deleting an id that has no row is likewise silent.
        await conn.ExecuteAsync(new CommandDefinition(
            "DELETE FROM conexao WHERE id = @Id", new { Id = id }, cancellationToken: ct));
    }
}
