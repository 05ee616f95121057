/*
 * Reads and writes BuddyWin on/off flags stored as integer columns in configuracao_painel, opening
 * one connection per call from IDbConnectionFactory. Writing maps the enum to a column name and
 * stores 1 or 0. Reading takes the first row and hands its five nullable values to
 * ConfiguracaoBuddyWin.
 */
using Dapper;
using PainelBririLix.Application.Repositories;
using PainelBririLix.Domain.Entities;
using PainelBririLix.Domain.Enums;
using PainelBririLix.Infrastructure.Data;

namespace PainelBririLix.Infrastructure.Repositories;

/// <summary>
/// Parâmetros do BuddyWin nas colunas opt/remoto/vacum/bkp/homologacao de configuracao_painel.
/// </summary>
public sealed class BuddyWinParametrosRepository : IBuddyWinParametrosRepository
{
    private readonly IDbConnectionFactory _db;
    public BuddyWinParametrosRepository(IDbConnectionFactory db) => _db = db;

    /// <summary>
    /// The UPDATE has no WHERE clause, so it sets the column in every row of configuracao_painel,
    /// not only in the row that BuscarParametrosAsync reads.
    /// </summary>
    public async Task GravarParametroAsync(BuddyWinParametro parametro, bool ativo, CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        // The column name comes only from the fixed enum mapping.
        await conn.ExecuteAsync(new CommandDefinition(
            $"UPDATE configuracao_painel SET {parametro.ToNomeColuna()} = @valor",
            new { valor = ativo ? 1 : 0 }, cancellationToken: ct));
    }

    public async Task<ConfiguracaoBuddyWin> BuscarParametrosAsync(CancellationToken ct = default)
    {
        using var conn = _db.CreateConnection();
        var r = await conn.QueryFirstOrDefaultAsync<ParametrosRow>(
            new CommandDefinition("SELECT opt, remoto, vacum, bkp, homologacao FROM configuracao_painel LIMIT 1",
                cancellationToken: ct));
        // With no row at all the result is ConfiguracaoBuddyWin.Vazia(). A row with NULL columns
        // is passed through as null values instead.
        return r is null
            ? ConfiguracaoBuddyWin.Vazia()
            : new ConfiguracaoBuddyWin(r.Opt, r.Remoto, r.Vacum, r.Bkp, r.Homologacao);
    }

    /// <summary>
    /// Nullable ints let NULL columns load without a conversion error.
    /// </summary>
    private sealed class ParametrosRow
    {
        public int? Opt { get; init; }
        public int? Remoto { get; init; }
        public int? Vacum { get; init; }
        public int? Bkp { get; init; }
        public int? Homologacao { get; init; }
    }
}
