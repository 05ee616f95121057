namespace PainelBririLix.Infrastructure.Configuration;

/// <summary>
/// Caminho do executável do painel; ResolvedorDiretorios sobe a partir dele até a pasta "BririLix".
/// </summary>
public sealed class AppCaminhoOptions
{
    public string CaminhoExecutavel { get; set; } = Environment.ProcessPath ?? string.Empty;
}
