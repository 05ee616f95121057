/*
 * Decides whether this workstation still has release notes to show for the current panel version,
 * and records when they have been shown. VerificarPendenteAsync returns an entry only when the
 * session holds a workstation, the version UUID stored for it equals the session's UUId, and its
 * shown flag is not yet set. MarcarComoExibidoAsync sets that flag, so callers display the entry
 * first and mark it afterwards.
 */
using Microsoft.Extensions.Logging;
using PainelBririLix.Application.Interfaces;
using PainelBririLix.Application.Session;
using PainelBririLix.Domain.Entities;

namespace PainelBririLix.Application.Services;

public sealed class ReleaseNotesLocalService : IReleaseNotesLocalService
{
    private readonly IPainelRepository _painelRepository;
    private readonly SessaoUsuario _sessao;
    private readonly ILogger<ReleaseNotesLocalService> _logger;

    public ReleaseNotesLocalService(
        IPainelRepository painelRepository,
        SessaoUsuario sessao,
        ILogger<ReleaseNotesLocalService> logger)
    {
        ArgumentNullException.ThrowIfNull(painelRepository);
        ArgumentNullException.ThrowIfNull(sessao);
        ArgumentNullException.ThrowIfNull(logger);
        _painelRepository = painelRepository;
        _sessao = sessao;
        _logger = logger;
    }

    public async Task<ReleaseNotesEntry?> VerificarPendenteAsync(CancellationToken ct = default)
    {
        // A WorkstationId of 0 returns null before any repository call.
        if (_sessao.WorkstationId == 0) return null;

        var wsUuid = await _painelRepository.ObterVersaoUuidWorkstationAsync(_sessao.WorkstationId, ct);
        // The UUID comparison ignores case. A null UUID from the repository never matches a
        // non-null session UUId.
        if (!string.Equals(wsUuid, _sessao.UUId, StringComparison.OrdinalIgnoreCase)) return null;

        var jaExibido = await _painelRepository.ObterReleaseExibidoWorkstationAsync(_sessao.WorkstationId, ct);
        if (jaExibido) return null;

        var versao = await _painelRepository.BuscarVersaoAsync(ct);
        if (versao is null) return null;

        return new ReleaseNotesEntry
        {
            Versao  = string.IsNullOrWhiteSpace(versao.Versao) ? _sessao.VersaoPainel : versao.Versao,
            Data    = versao.DataUltimaAtualizacao,
            Titulo  = null,
            Itens   = ConverterDetalhes(versao.Detalhes)
        };
    }

    /// <summary>
    /// WorkstationId is forwarded as it stands, including 0.
    /// </summary>
    public Task MarcarComoExibidoAsync(CancellationToken ct = default) =>
        _painelRepository.MarcarReleaseExibidoWorkstationAsync(_sessao.WorkstationId, ct);

    private static List<string> ConverterDetalhes(string? detalhes)
    {
        // Splits on Environment.NewLine and "\n", then trims and drops blanks, so "a\r\n\r\n b "
        // gives ["a", "b"] on any platform.
        if (string.IsNullOrWhiteSpace(detalhes)) return [];
        return detalhes
            .Split(new[] { Environment.NewLine, "\n" }, StringSplitOptions.RemoveEmptyEntries)
            .Select(s => s.Trim())
            .Where(s => !string.IsNullOrEmpty(s))
            .ToList();
    }
}
