using PainelBririLix.Application.DTOs;

namespace PainelBririLix.Application.Services;

/// <summary>
/// Queries the external PostgreSQL base directly.
/// </summary>
public interface IEmpresaExternaService
{
    /// <summary>
    /// Busca diretamente na base externa (PostgreSQL) a lista de todas as empresas com status aberta.
    /// </summary>
    Task<List<EmpresaSelecionavelDto>?> ListarEmpresasAbertasAsync(
        ConexaoDto conexao,
        CancellationToken ct = default);
}
