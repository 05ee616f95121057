/*
 * Forwards BuddyWin parameter reads and writes to the injected repository, which owns all
 * persistence against configuracao_painel. Each public method passes its arguments and
 * cancellation token unchanged and returns the repository's task as is.
 */
using Microsoft.Extensions.Logging;
using PainelBririLix.Application.Repositories;
using PainelBririLix.Domain.Entities;
using PainelBririLix.Domain.Enums;


namespace PainelBririLix.Application.Services;

public sealed class BuddyWinParametrosService : IBuddyWinParametrosService
{
    private readonly IBuddyWinParametrosRepository     _repository;
    private readonly ILogger<BuddyWinParametrosService> _logger;

    public BuddyWinParametrosService(
        IBuddyWinParametrosRepository      repository,
        ILogger<BuddyWinParametrosService>  logger)
    {
        // Both dependencies are rejected at construction. The forwarding methods never check
        // _repository, so a null here would only surface later as a NullReferenceException.
        ArgumentNullException.ThrowIfNull(repository); ArgumentNullException.ThrowIfNull(logger);
        _repository = repository;
        _logger     = logger;
    }

    /// <summary>Ativa ou desativa um parâmetro do BuddyWin em configuracao_painel.</summary>
    public Task GravarParametroAsync(BuddyWinParametro parametro, bool ativo, CancellationToken ct = default) =>
        _repository.GravarParametroAsync(parametro, ativo, ct);

    /// <summary>Retorna o estado atual dos parâmetros do BuddyWin em configuracao_painel.</summary>
    public Task<ConfiguracaoBuddyWin> BuscarParametrosAsync(CancellationToken ct = default) =>
        _repository.BuscarParametrosAsync(ct);
}
