/*
 * Reads the client's CNPJ from the cliente table with a Dapper scalar query, on a connection
 * created and disposed for each call.
 */
using Dapper;
using PainelBririLix.Application.Repositories;
using PainelBririLix.Infrastructure.Data;

namespace PainelBririLix.Infrastructure.Repositories;

public sealed class ClienteRepository : IClienteRepository
{
    private readonly IDbConnectionFactory _db;
    public ClienteRepository(IDbConnectionFactory db) => _db = db;

    public async Task<string?> ObterCnpjAsync(CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        // LIMIT 1 keeps a single row, in no set order; an empty table yields null.
        return await conn.ExecuteScalarAsync<string?>(
            new CommandDefinition("SELECT cnpj_cliente FROM cliente LIMIT 1", cancellationToken: ct));
    }
}
