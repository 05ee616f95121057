using PainelBririLix.Application.DTOs;

namespace PainelBririLix.Application.Services;

/// <summary>
/// Tells whether a newer version is available and returns it.
/// </summary>
public interface IVerificacaoVersaoService
{
    /// <summary>
    /// Consulta atualização: true = nova versão disponível.
    /// </summary>
    Task<bool> TemAtualizacaoPendenteAsync(CancellationToken ct = default);

    /// <summary>
    /// Retorna a versão disponível na API.
    /// </summary>
    Task<VersaoDto?> ObterVersaoDisponivelAsync(CancellationToken ct = default);
}
