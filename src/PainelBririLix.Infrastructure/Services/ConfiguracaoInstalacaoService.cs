using System.Text.Json;
using PainelBririLix.Domain.Interfaces;
using PainelBririLix.Infrastructure.Configuration;

namespace PainelBririLix.Infrastructure.Services;

/// <summary>
/// Lê o arquivo workstation.json gerado pelo instalador em modo cliente.
/// Localizado em <c>%ProgramData%\BririLix\workstation.json</c>.
/// </summary>
public sealed class ConfiguracaoInstalacaoService : IConfiguracaoInstalacao
{
    private static readonly string CaminhoArquivo = Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
        "BririLix", "workstation.json");

    public bool EhWorkstation { get; }

    /// <summary>Caminho UNC resolvido durante o parse; <c>null</c> se ausente ou arquivo não existe.</summary>
    public string? SharedRoot { get; }

    /// <summary>Hostname do servidor file-host resolvido; <c>null</c> se ausente.</summary>
    public string? ServerHost { get; }

    /// <summary>Nome do compartilhamento resolvido; <c>null</c> se ausente.</summary>
    public string? ServerShare { get; }

    public ConfiguracaoInstalacaoService()
    {
        // A missing file leaves EhWorkstation false, so the install is treated as server mode.
        if (!File.Exists(CaminhoArquivo))
            return;

        try
        {
            using var stream = File.OpenRead(CaminhoArquivo);
            using var doc    = JsonDocument.Parse(stream);
            var root          = doc.RootElement;

            // Any mode other than "workstation", in any case, also counts as server mode and
            // leaves all paths null.
            if (!root.TryGetProperty("mode", out var mode) ||
                !string.Equals(mode.GetString(), "workstation", StringComparison.OrdinalIgnoreCase))
                return;

            EhWorkstation = true;

            if (root.TryGetProperty("paths", out var paths) &&
                paths.TryGetProperty("sharedRoot", out var sr))
                SharedRoot = sr.GetString();

            if (root.TryGetProperty("server", out var server))
            {
                if (server.TryGetProperty("host", out var h))
                    ServerHost = h.GetString();
                if (server.TryGetProperty("share", out var sh))
                    ServerShare = sh.GetString();
            }
        }
        catch
        {
            // JSON corrompido ou formato inesperado — trata como instalação server
        }
    }
}
