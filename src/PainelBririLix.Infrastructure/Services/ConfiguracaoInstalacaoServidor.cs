using PainelBririLix.Domain.Interfaces;

namespace PainelBririLix.Infrastructure.Services;

/// <summary>
/// Configuração de instalação em modo servidor: não é workstation e não usa
/// compartilhamento de rede, portanto todos os caminhos configurados são nulos.
/// </summary>
public sealed class ConfiguracaoInstalacaoServidor : IConfiguracaoInstalacao
{
    /// <summary>Sempre false para servidor (usa caminho tradicional).</summary>
    public bool EhWorkstation => false;

    /// <summary>Sempre null para servidor (usa caminho tradicional).</summary>
    public string? SharedRoot => null;

    /// <summary>Sempre null para servidor (usa caminho tradicional).</summary>
    public string? ServerHost => null;

    /// <summary>Sempre null para servidor (usa caminho tradicional).</summary>
    public string? ServerShare => null;
}
