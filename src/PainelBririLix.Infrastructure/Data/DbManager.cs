using System.Data;
using System.Data.Common;
using Dapper;
using Microsoft.Data.Sqlite;
using Microsoft.Extensions.Options;
using PainelBririLix.Domain.Interfaces;

namespace PainelBririLix.Infrastructure.Data;

/// <summary>
/// Conexões SQLite com coff.dat (IDbConnectionFactory e IDbManager são a mesma coisa) e criação do
/// esquema a partir de Data/coff.sql, o mesmo arquivo usado pelo painel VB.
/// </summary>
public sealed class DbManager : IDbConnectionFactory, IDbManager
{
    private readonly string _connectionString;

    public DbManager(IOptions<DatabaseOptions> options)
    {
        ArgumentNullException.ThrowIfNull(options);
        _connectionString = options.Value.ConnectionString;
    }

    public DbConnection CreateConnection() => new SqliteConnection(_connectionString);

    public IDbConnection CriarConexao() => CreateConnection();

    public async Task EnsureSchemaAsync()
    {
        string script;
        using (var stream = typeof(DbManager).Assembly.GetManifestResourceStream("PainelBririLix.Infrastructure.Data.coff.sql")
                            ?? throw new InvalidOperationException("Esquema coff.sql não encontrado."))
        using (var reader = new StreamReader(stream))
            script = await reader.ReadToEndAsync();

        using var conn = CreateConnection();
        await conn.ExecuteAsync(script);
    }
}
