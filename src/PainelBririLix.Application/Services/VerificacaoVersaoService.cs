using PainelBririLix.Application.Interfaces;
using PainelBririLix.Application.Session;
using Microsoft.Extensions.Logging;

namespace PainelBririLix.Application.Services;

/// <summary>
/// Implementa <see cref="IVerificacaoVersaoService"/> para o caso em que o UUID registrado
/// e a versão do banco diferem dos que estão em execução.
/// </summary>
public sealed class VerificacaoVersaoService : IVerificacaoVersaoService
{
    private readonly IPainelRepository _painelRepository;
    private readonly SessaoUsuario _sessao;
    private readonly ILogger<VerificacaoVersaoService> _logger;

    public VerificacaoVersaoService(
        IPainelRepository painelRepository,
        SessaoUsuario sessao,
        ILogger<VerificacaoVersaoService> logger)
    {
        ArgumentNullException.ThrowIfNull(painelRepository);
        ArgumentNullException.ThrowIfNull(sessao);
        ArgumentNullException.ThrowIfNull(logger);
        _painelRepository = painelRepository;
        _sessao = sessao;
        _logger = logger;
    }

    /// <summary>
    /// Retorna <c>true</c> quando o UUID no banco difere do da sessão
    /// E a versão do banco difere da versão em execução.
    /// </summary>
    public async Task<bool> TemAtualizacaoPendenteAsync(CancellationToken ct = default)
    {
        // A null result ends the check as "no update", and so does a blank Uuid or Versao.
        var versao = await _painelRepository.BuscarVersaoAsync(ct);

        if (versao is null)
            return false; // Sem versão registrada → não é fluxo de atualização

        // Both tests ignore case. A blank value in the database never counts as different, so an
        // empty record cannot trigger an update.
        bool uuidDiferente = !string.IsNullOrWhiteSpace(versao.Uuid)
            && !string.Equals(versao.Uuid, _sessao.UUId, StringComparison.OrdinalIgnoreCase);

        bool versaoDiferente = !string.IsNullOrWhiteSpace(versao.Versao)
            && !string.Equals(versao.Versao, _sessao.VersaoPainel, StringComparison.OrdinalIgnoreCase);

        // Both must differ: a new UUID with the same version, or the reverse, is not reported as
        // pending.
        return uuidDiferente && versaoDiferente;
    }

    /// <inheritdoc/>
    public Task<DTOs.VersaoDto?> ObterVersaoDisponivelAsync(CancellationToken ct = default)
        => _painelRepository.BuscarVersaoAsync(ct);
}
