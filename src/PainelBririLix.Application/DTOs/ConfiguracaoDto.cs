/*
 * Holds one client's configuration. The integer options are nullable, so an absent value stays
 * distinct from zero.
 */
namespace PainelBririLix.Application.DTOs;

public sealed class ConfiguracaoDto
{
    public string TipoInstalacao { get; set; } = string.Empty;
    public string CnpjCliente { get; set; } = string.Empty;
    /// <summary>
    /// Null when no value has been set.
    /// </summary>
    public DateTime? DataUltimoAcesso { get; set; }
    public int? Opt { get; set; }
    public int? Remoto { get; set; }
    public int? Vacum { get; set; }
    public int? Bkp { get; set; }
    public int? Homologacao { get; set; }
}
