using PainelBririLix.Application.Licensing;
using PainelBririLix.Domain.Enums;

namespace PainelBririLix.Application.Interfaces;

/// <summary>
/// Installation licensing: first access, routine validation and reactivation by serial, all
/// returning LicenseResult.
/// </summary>
public interface ILicenseService
{
    /// <summary>
    /// Primeiro acesso: valida credenciais + registra serial de instalação + ativa na API.
    /// </summary>
    Task<LicenseResult> ValidarPrimeiroAcessoAsync(
        TipoInstalacao tipo,
        string serialInstalacao,
        string cnpj,
        CancellationToken ct = default);

    /// <summary>
    /// Uso normal: valida a licença salva localmente contra a API.
    /// </summary>
    Task<LicenseResult> ValidarLicencaInstalacaoAsync(
        TipoInstalacao tipo,
        CancellationToken ct = default);

    /// <summary>
    /// Reativa um serial pelo número — recupera o registro local.
    /// </summary>
    Task<LicenseResult> ReativarAsync(string serialInstalacao, CancellationToken ct = default);

    /// <summary>
    /// Verifica se já existe algum registro local de instalação.
    /// </summary>
    Task<bool> TemRegistroLocalAsync(CancellationToken ct = default);
}
