/*
 * Has the same two members as IBuddyWinParametrosRepository: one parameter toggled per write, and
 * the full configuration returned per read.
 */
using PainelBririLix.Domain.Entities;
using PainelBririLix.Domain.Enums;

namespace PainelBririLix.Application.Services;

public interface IBuddyWinParametrosService
{
    Task GravarParametroAsync(BuddyWinParametro parametro, bool ativo, CancellationToken ct = default);

    Task<ConfiguracaoBuddyWin> BuscarParametrosAsync(CancellationToken ct = default);
}
