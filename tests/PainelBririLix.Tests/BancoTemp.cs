/*
 * Gives each test its own disposable folder holding a freshly created SQLite database, along with
 * a DbManager, a PainelRepository and a session with fixed values. The only way to build one is
 * CriarAsync, so the schema always exists before a test uses it.
 */
using Microsoft.Data.Sqlite;
using Microsoft.Extensions.Logging.Abstractions;
using Microsoft.Extensions.Options;
using PainelBririLix.Application.Session;
using PainelBririLix.Infrastructure.Data;
using PainelBririLix.Infrastructure.Repositories;

namespace PainelBririLix.Tests;

/// <summary>
/// Uma pasta temporária com um coff.dat novo, criado por DbManager.EnsureSchemaAsync a partir de coff.sql.
/// </summary>
public sealed class BancoTemp : IDisposable
{
    /// <summary>
    /// Each instance gets a new uniquely named temp folder with the "painel-" prefix.
    /// </summary>
    public string Pasta { get; } = Directory.CreateTempSubdirectory("painel-").FullName;
    public string CaminhoBanco => Path.Combine(Pasta, "coff.dat");
    public DbManager Db { get; }
    public PainelRepository Painel { get; }
    public SessaoUsuario Sessao { get; } = new() { UUId = "uuid-atual", VersaoPainel = "3.0.0" };

    private BancoTemp()
    {
        Db = new DbManager(Options.Create(new DatabaseOptions { ConnectionString = $"Data Source={CaminhoBanco}" }));
        Painel = new PainelRepository(Db, NullLogger<PainelRepository>.Instance);
    }

    public static async Task<BancoTemp> CriarAsync()
    {
        var banco = new BancoTemp();
        await banco.Db.EnsureSchemaAsync();
        return banco;
    }

    public void Dispose()
    {
        // Pooled SQLite connections can keep coff.dat open, so the pools are cleared before the
        // folder is deleted.
        SqliteConnection.ClearAllPools();
        Directory.Delete(Pasta, recursive: true);
    }
}
