/*
 * Persists BuddyWin parameters: each write turns one BuddyWinParametro on or off, and a read
 * returns them all as a ConfiguracaoBuddyWin.
 */
using PainelBririLix.Domain.Entities;
using PainelBririLix.Domain.Enums;

namespace PainelBririLix.Application.Repositories;

public interface IBuddyWinParametrosRepository
{
    Task GravarParametroAsync(BuddyWinParametro parametro, bool ativo, CancellationToken ct = default);

    Task<ConfiguracaoBuddyWin> BuscarParametrosAsync(CancellationToken ct = default);
}
