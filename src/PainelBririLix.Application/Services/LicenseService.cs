/*
 * Decides whether the panel may open on this machine by asking the licensing API, and turns each
 * answer into a LicenseResult: open, block, wait for release, or reactivate. Each flow starts the
 * same way. It collects hardware data, derives a fingerprint from the board id, BIOS serial and
 * system UUID, and reads the client's CNPJ from the panel repository. A Workstation's first access
 * asks /serial/consulta and hands unknown machines to AtivacaoNovaAsync. Reactivation calls
 * /confirmation and routes the status through AvaliarConfirmacaoAsync, which writes the local
 * machine record only when access is opened. API exceptions other than cancellation become
 * blocking results instead of propagating.
 */
using Microsoft.Extensions.Logging;
using PainelBririLix.Application.Interfaces;
using PainelBririLix.Application.Licensing;
using PainelBririLix.Domain.Entities;
using PainelBririLix.Domain.Enums;
using PainelBririLix.Domain.Interfaces;

namespace PainelBririLix.Application.Services;

public sealed partial class LicenseService : ILicenseService
{
    /// <summary>
    /// Collaborators are set once in the constructor and never reassigned. _painel supplies the
    /// CNPJ, _repository the machine record stored locally, and _api the remote licensing calls.
    /// </summary>
    private readonly IFingerprintService _fingerprint;
    private readonly ILicenseRepository _repository;
    private readonly IPainelRepository _painel;
    private readonly ILicenseApiClient _api;
    private readonly ILogger<LicenseService> _logger;

    private const int FallbackHoras = 24;

    public LicenseService(
        IFingerprintService fingerprint,
        ILicenseRepository repository,
        IPainelRepository painel,
        ILicenseApiClient api,
        ILogger<LicenseService> logger)
    {
        _fingerprint = fingerprint;
        _repository = repository;
        _painel = painel;
        _api = api;
        _logger = logger;
    }

    // ── Primeiro acesso via /serial/consulta — apenas Workstation ────────────

    public async Task<LicenseResult> ValidarPrimeiroAcessoAsync(
        TipoInstalacao tipo,
        string serialInstalacao,
        string cnpj,
        CancellationToken ct = default)
    {
        // Esta lógica é exclusiva da Workstation.
        if (tipo != TipoInstalacao.Workstation)
            return LicenseResult.Bloquear("ValidarPrimeiroAcessoAsync não é suportado para Servidor.");

        // Only Workstation installs reach this point. The cnpj argument is overwritten with the
        // CNPJ stored in the panel, or an empty string when none is stored. serialInstalacao is
        // not read in this method.
        _logger.LogDebug("[LICENSE] ValidarPrimeiroAcessoAsync iniciado — tipo={Tipo}", tipo);

        var hw = _fingerprint.Collect();
        // The same three hardware values feed Calculate in every flow, so the fingerprint saved
        // here matches later lookups by GetByFingerprintAsync on the same hardware.
        var fingerprint = _fingerprint.Calculate(hw.PlacaMaeId, hw.BiosSerial, hw.SystemUUID);
        cnpj = await _painel.ObterCnpjClienteAsync(ct) ?? string.Empty;

        // Only the first 8 fingerprint characters and the first 6 CNPJ characters are logged. For
        // example, 12345678000199 is logged as 123456***, while a CNPJ of 6 characters or fewer is
        // logged whole.
        _logger.LogDebug("[LICENSE] ValidarPrimeiroAcessoAsync — fingerprint={FP} cnpj={Cnpj}",
            fingerprint[..8], cnpj.Length > 6 ? cnpj[..6] + "***" : cnpj);

        _logger.LogDebug("[LICENSE] Chamando /serial/consulta — cnpj={Cnpj} fp={FP}",
            cnpj.Length > 6 ? cnpj[..6] + "***" : cnpj,
            fingerprint[..8]);

        ConsultaResponse consulta;
        try
        {
            // Cancellation propagates to the caller; any other exception from the call is logged
            // and returned as Bloquear, so the caller gets a result rather than an exception.
            consulta = await _api.ConsultarAsync(new ConsultaRequest
            {
                Cnpj        = cnpj,
                Fingerprint = fingerprint
            }, ct);
        }
        catch (Exception ex) when (ex is not OperationCanceledException)
        {
            _logger.LogError(ex, "[LICENSE] Falha em /serial/consulta.");
            return LicenseResult.Bloquear("Sem conexão com a API. Verifique sua internet.");
        }

        _logger.LogDebug("[LICENSE] /serial/consulta — Existe={Existe} Status={Status}",
            consulta.Existe, consulta.StatusSerial);

        // Máquina já registrada → verificar status e abrir
        if (consulta.Existe)
        {
            // This endpoint's status is matched case-insensitively against "ATIVA". Any other
            // value, including an empty one, blocks and quotes the status in the message.
            if (consulta.StatusSerial.Equals("ATIVA", StringComparison.OrdinalIgnoreCase))
                return LicenseResult.Abrir();

            // Status DESATIVADO ou qualquer outro — máquina não pode prosseguir
            return LicenseResult.Bloquear(
                $"Acesso não liberado (status: {consulta.StatusSerial}). Contate o administrador.");
        }

        // Máquina NÃO registrada → fluxo de primeiro registro via /auth/activate
        _logger.LogDebug("[LICENSE] Workstation não registrada — chamando /auth/activate.");
        // An unregistered machine goes to activation with an empty serial and the CNPJ read above.
        return await AtivacaoNovaAsync(hw, fingerprint, string.Empty,
                                       cnpj, tipo, ct);
    }

    // ── Reativar após licença desativada ─────────────────────────────────────

    public async Task<LicenseResult> ReativarAsync(
        string serialInstalacao,
        CancellationToken ct = default)
    {
        // Reactivation recomputes the fingerprint only to find the stored record, and reads from
        // it just the installation type.
        var hw = _fingerprint.Collect();
        var fingerprint = _fingerprint.Calculate(hw.PlacaMaeId, hw.BiosSerial, hw.SystemUUID);

        // Recuperar tipo do registro existente
        var registro = await _repository.GetByFingerprintAsync(fingerprint, ct);
        // A missing record, or any stored Tipo other than "workstation" in any case, yields
        // Servidor. So a machine with no local record is reactivated as a server.
        var tipo = string.Equals(registro?.Tipo, "workstation", StringComparison.OrdinalIgnoreCase)
            ? TipoInstalacao.Workstation
            : TipoInstalacao.Servidor;

        var cnpj = await _painel.ObterCnpjClienteAsync(ct) ?? string.Empty;
        // A blank CNPJ blocks before any API call is made.
        if (string.IsNullOrWhiteSpace(cnpj))
            return LicenseResult.Bloquear("CNPJ não encontrado. Verifique se o login foi realizado.");

        return await ProcessarComAtivacaoAsync(hw, fingerprint, serialInstalacao, cnpj, tipo, ct);
    }

    // ── Processamento central: /auth/activate + /confirmation ────────────────

    private async Task<LicenseResult> ProcessarComAtivacaoAsync(
        HardwareData hw,
        string fingerprint,
        string serial,
        string cnpj,
        TipoInstalacao tipo,
        CancellationToken ct)
    {
        ConfirmationResponse confirm;
        try
        {
            // /confirmation receives the type as "SERVER" or "WORKSTATION" from TipoStr, not the
            // lower-case form that PersistirRegistroAsync stores.
            confirm = await _api.ConfirmAsync(new ConfirmationRequest
            {
                Fingerprint      = fingerprint,
                SerialInstalacao = serial,
                Cnpj             = cnpj,
                Tipo             = TipoStr(tipo)
            }, ct);
        }
        catch (Exception ex) when (ex is not OperationCanceledException)
        {
            _logger.LogError(ex, "[LICENSE] Falha em GET /confirmation.");
            return LicenseResult.Bloquear("Não foi possível validar a licença. Verifique a conexão.");
        }

        return await AvaliarConfirmacaoAsync(confirm, hw, fingerprint, serial, cnpj, tipo, ct);
    }

    // ── Avalia resposta do /confirmation para fluxos de reativação/ativação nova ─

    private async Task<LicenseResult> AvaliarConfirmacaoAsync(
        ConfirmationResponse confirm,
        HardwareData hw,
        string fingerprint,
        string serial,
        string cnpj,
        TipoInstalacao tipo,
        CancellationToken ct)
    {
        // Statuses are lower-cased before matching, so "ATIVO" and "ativo" take the same branch.
        switch (confirm.Status.ToLowerInvariant())
        {
            case "ativo":
                // Workstation aguardando liberação → retornar ao chamador
                if (tipo == TipoInstalacao.Workstation && !confirm.LiberarAcesso)
                {
                    return LicenseResult.AguardarLiberacao(
                        "Workstation cadastrada. Aguardando liberação pelo administrador.");
                }
                // The record is saved before Abrir is returned. If saving throws, the exception
                // propagates and no result is produced.
                await PersistirRegistroAsync(hw, fingerprint, serial, cnpj, tipo, ct);
                return LicenseResult.Abrir();

            case "desativado":
                _logger.LogWarning("[LICENSE] Máquina desativada na API. {Msg}", confirm.Mensagem);
                return LicenseResult.Reativar(
                    string.IsNullOrWhiteSpace(confirm.Mensagem)
                        ? "Licença desativada. Informe um novo serial de instalação."
                        : confirm.Mensagem);

            // When the API does not know the machine, a new activation starts with the same
            // hardware data, serial, CNPJ and type.
            case "nao_existe":
                return await AtivacaoNovaAsync(hw, fingerprint, serial, cnpj, tipo, ct);

            case "bloqueado":
                _logger.LogWarning("[LICENSE] Acesso bloqueado pela API. {Msg}", confirm.Mensagem);
                return LicenseResult.Bloquear(confirm.Mensagem);

            case "api_invalida":
                _logger.LogError("[LICENSE] API retornou resposta inesperada (HTML?): {Msg}", confirm.Mensagem);
                return LicenseResult.Bloquear(
                    "Serviço de licença indisponível. Verifique a conexão com a internet.");

            default:
                _logger.LogWarning("[LICENSE] Status desconhecido: {Status}", confirm.Status);
                return LicenseResult.Bloquear("Resposta inesperada do servidor de licenças.");
        }
    }

    // ── Persistência local ────────────────────────────────────────────────────

    private async Task PersistirRegistroAsync(
        HardwareData hw,
        string fingerprint,
        string serial,
        string cnpj,
        TipoInstalacao tipo,
        CancellationToken ct)
    {
        // Tipo is stored as lower-case "servidor" or "workstation", the form ReativarAsync reads
        // back. Rotulo is left empty for a Workstation, and both timestamps are taken in UTC.
        await _repository.SaveMachineAsync(new MachineRecord
        {
            Fingerprint        = fingerprint,
            Tipo               = tipo == TipoInstalacao.Servidor ? "servidor" : "workstation",
            PlacaMaeId         = hw.PlacaMaeId,
            BiosSerial         = hw.BiosSerial,
            SystemUUID         = hw.SystemUUID,
            SistemaOperacional = hw.OsCaption,
            Rotulo             = tipo == TipoInstalacao.Workstation ? string.Empty : hw.Rotulo,
            SerialInstalacao   = serial,
            DataColeta         = DateTime.UtcNow,
            UltimoAcessoApi    = DateTime.UtcNow
        }, ct);

        _logger.LogInformation("[LICENSE] Registro persistido — tipo={Tipo} fp={FP}…", tipo, fingerprint[..8]);
    }

    // ── Helpers de mapeamento ─────────────────────────────────────────────────

    // Avalia resposta de /confirmation para revalidação diária.
    private static LicenseResult AvaliarConfirmacaoDiaria(
        ConfirmationResponse confirm,
        TipoInstalacao tipo,
        string serial)
    {
        // Unlike AvaliarConfirmacaoAsync, this method persists nothing and starts no activation.
        // "nao_existe" asks for reactivation and shows the masked serial, and "api_invalida" falls
        // through to the default block.
        switch (confirm.Status.ToLowerInvariant())
        {
            case "ativo":
                if (tipo == TipoInstalacao.Workstation && !confirm.LiberarAcesso)
                {
                    return LicenseResult.AguardarLiberacao(
                        "Workstation cadastrada. Aguardando liberação pelo administrador.");
                }
                return LicenseResult.Abrir();

            case "desativado":
                return LicenseResult.Reativar(
                    string.IsNullOrWhiteSpace(confirm.Mensagem)
                        ? "Licença desativada. Informe um novo serial de instalação."
                        : confirm.Mensagem);

            case "nao_existe":
                return LicenseResult.Reativar(
                    $"Registro não encontrado. Serial: {MascararSerial(serial)}");

            case "bloqueado":
                return LicenseResult.Bloquear(confirm.Mensagem);

            default:
                return LicenseResult.Bloquear(
                    "Resposta inesperada do servidor de licenças.");
        }
    }

    // Verifica se existe registro local compatível com o hardware atual.
    public async Task<bool> TemRegistroLocalAsync(CancellationToken ct = default)
    {
        // A record counts only if it matches the fingerprint of the current hardware. After a
        // change to the board id, BIOS serial or system UUID, an older record no longer matches
        // and false is returned.
        var hw = _fingerprint.Collect();
        var fp = _fingerprint.Calculate(hw.PlacaMaeId, hw.BiosSerial, hw.SystemUUID);
        var registro = await _repository.GetByFingerprintAsync(fp, ct);
        return registro is not null;
    }

    /// <summary>
    /// Every value other than Servidor maps to "WORKSTATION".
    /// </summary>
    private static string TipoStr(TipoInstalacao tipo)
        => tipo == TipoInstalacao.Servidor ? "SERVER" : "WORKSTATION";

    private static string MascararSerial(string serial)
    {
        // Null or empty serials, and serials of up to 6 characters, come back unchanged. Longer
        // ones keep only their last 6 characters behind five asterisks, whatever their length, so
        // "ABCDEFGHIJ" becomes "*****EFGHIJ".
        if (string.IsNullOrEmpty(serial) || serial.Length <= 6) return serial;
        return $"*****{serial[^6..]}";
    }
}
