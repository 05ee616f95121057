/*
 * Holds per-user session state, including identity, version, directories, hardware fingerprint,
 * operating system details, authentication, client, active installation and last notice. Two
 * methods fill the hardware fields from injected services. Both methods write PlacaMaeId, so
 * whichever runs last decides its value. InstalacaoAtual is created with the session and has no
 * setter, so it is reset through its Limpar method.
 */
using PainelBririLix.Application.DTOs;
using PainelBririLix.Domain.Interfaces;

namespace PainelBririLix.Application.Session;

public sealed class SessaoUsuario
{
    public string UUId { get; init; } = "00000000-0000-0000-0000-000000000000";
    public string VersaoPainel { get; init; } = "2.0.0";
    public string DiretorioPainel { get; set; } = string.Empty;
    public string DiretorioBuddyWin { get; set; } = string.Empty; 
    public string NumeroSerie { get; set; } = string.Empty;
    public int  WorkstationId { get; set; }

    // Fingerprint
    public string PlacaMaeId   { get; set; } = string.Empty;
    public string Fingerprint  { get; set; } = string.Empty;
    public string BiosSerial   { get; set; } = string.Empty;
    public string SystemUuid   { get; set; } = string.Empty;

    // Informações do SO
    public string SistemaOperacional { get; set; } = string.Empty;
    public string EnderecoMac        { get; set; } = string.Empty;

    // Auth
    public string? UsuarioLogado     { get; set; }
    public string? TokenAutenticacao { get; set; }
    /// <summary>
    /// Set independently of TokenAutenticacao and UsuarioLogado. Nothing here keeps the three
    /// fields consistent.
    /// </summary>
    public bool    Autenticado       { get; set; }

    // Cliente
    public string?    NomeCliente      { get; set; }
    public string?    CodigoCliente    { get; set; }
    public ClienteDto? Cliente         { get; set; }

    // Versão
    public bool VersaoAtualizada { get; set; }

    // Instalação ativa (perfil)
    public InstalacaoInfo? InstalacaoAtiva { get; set; }

    // Último aviso recebido.
    public AvisoMensagem? UltimoAviso { get; set; }

    // Instalação corrente.
    public InstalacaoContexto InstalacaoAtual { get; } = new();

    /// <summary>
    /// Copies the motherboard id, operating system and MAC address from the hardware service.
    /// Calling this after PopularFingerprintInfo replaces the PlacaMaeId taken from that
    /// fingerprint snapshot.
    /// </summary>
    public void PopularHardwareInfo(IHardwareInfoService hardware)
    {
        PlacaMaeId = hardware.ObterPlacaMaeId();
        SistemaOperacional = hardware.ObterSistemaOperacional();
        EnderecoMac = hardware.ObterEnderecoMac();
    }
    public void PopularFingerprintInfo(IFingerprintService fingerprintService)
    {
        // A single Collect snapshot supplies both the hash inputs and the stored fields, so
        // BiosSerial, SystemUuid and PlacaMaeId match exactly what Fingerprint was calculated
        // from.
        var hardware = fingerprintService.Collect();

        Fingerprint = fingerprintService.Calculate(
            hardware.PlacaMaeId,
            hardware.BiosSerial,
            hardware.SystemUUID);


        BiosSerial = hardware.BiosSerial;
        SystemUuid = hardware.SystemUUID;
        PlacaMaeId = hardware.PlacaMaeId;
    }
}
