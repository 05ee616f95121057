using PainelBririLix.Application.DTOs;

namespace PainelBririLix.Application.Services;

/// <summary>
/// Manages connections, config.txt generation and the Portal RH config.txt pair.
/// </summary>
public interface IConexaoService
{
    // ─── CRUD de conexões ────────────────────────────────────
    Task<List<ConexaoDto>> ListarAsync(CancellationToken ct = default);
    /// <summary>
    /// Returns an int id for the saved connection.
    /// </summary>
    Task<int> SalvarAsync(ConexaoDto dto, CancellationToken ct = default);
    Task ExcluirAsync(int id, CancellationToken ct = default);

    // ─── config.txt ──────────────────────────────────────────
    Task GerarConfigTxtAsync(CancellationToken ct = default);

    // ─── Portal RH (Formularios\config.txt) ──────────────────────────
    (ConexaoPortalRHDto Origem, ConexaoPortalRHDto Destino) LerPortalRH();

    /// <summary>
    /// Either side may be null.
    /// </summary>
    void SalvarPortalRH(
        ConexaoPortalRHDto? origem,
        ConexaoPortalRHDto? destino);
}
