/*
 * Mutable record of one registered machine: its fingerprint, three hardware identifiers, operating
 * system, label, installation serial, collection time, optional last API access time and two
 * integer flags. ILicenseRepository saves these records and looks them up by fingerprint. Text
 * properties default to empty, except Tipo, which defaults to "workstation".
 */
using System;

namespace PainelBririLix.Domain.Entities;

public sealed class MachineRecord
{
    public int Id { get; set; }
    public string Fingerprint { get; set; } = string.Empty;
    public string Tipo { get; set; } = "workstation";
    public string PlacaMaeId { get; set; } = string.Empty;
    public string BiosSerial { get; set; } = string.Empty;
    public string SystemUUID { get; set; } = string.Empty;
    public string SistemaOperacional { get; set; } = string.Empty;
    public string Rotulo { get; set; } = string.Empty;
    public string SerialInstalacao { get; set; } = string.Empty;
    public DateTime DataColeta { get; set; }
    public DateTime? UltimoAcessoApi { get; set; }
    public int LiberarAcesso { get; set; }
    public int Admin { get; set; }
}
