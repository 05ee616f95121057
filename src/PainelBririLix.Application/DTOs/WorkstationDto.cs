/*
 * Identifies a machine by fingerprint and hardware ids, along with its access flags.
 */
namespace PainelBririLix.Application.DTOs;

public sealed class WorkstationDto
{
    public string Fingerprint { get; set; } = string.Empty;
    public string PlacaMaeId { get; set; } = string.Empty;
    public string BiosSerial { get; set; } = string.Empty;
    public string SystemUuid { get; set; } = string.Empty;
    public int Id { get; set; }
    public int Admin { get; set; }
    public string SerialInstalacao { get; set; }
    public string Rotulo { get; set; } = string.Empty;
    public string Tipo { get; set; } = "workstation";

    /// <summary>
    /// Derived, not stored: 1 only when Tipo is exactly "servidor", compared case-sensitively, so
    /// the default "workstation" gives 0.
    /// </summary>
    public int Servidor => Tipo == "servidor" ? 1 : 0;
    public string SistemaOperacional { get; set; }
    public int LiberarAcesso { get; set; }
}
