using PainelBririLix.Domain.Entities;

namespace PainelBririLix.Application.Services;

/// <summary>
/// Returns the pending release notes, or null when there is nothing to show.
/// </summary>
public interface IReleaseNotesLocalService
{
    /// <summary>
    /// Verifica se o release notes deve ser exibido para uma nova versão.
    /// </summary>
    /// <returns>Release notes se deve exibir, null caso contrário.</returns>
    Task<ReleaseNotesEntry?> VerificarPendenteAsync(CancellationToken ct = default);

    /// <summary>
    /// Marca o release notes atual como exibido.
    /// </summary>
    Task MarcarComoExibidoAsync(CancellationToken ct = default);
}
