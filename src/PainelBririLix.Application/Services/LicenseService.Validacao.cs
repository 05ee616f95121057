/*
 * Revalidates the license saved on this machine and activates new installations against the
 * license API. Revalidation computes the fingerprint from the motherboard, BIOS and system UUID,
 * finds the local record, and sends a confirmation with the record's serial and the client CNPJ.
 * Each confirmation that opens stamps the last API access, and the offline fallback measures its
 * window from that stamp. A new activation sends the full hardware data; an accepted server
 * persists its record, while an accepted workstation gets no local record and waits for the
 * administrator.
 */
using Microsoft.Extensions.Logging;
using PainelBririLix.Application.Licensing;
using PainelBririLix.Domain.Entities;
using PainelBririLix.Domain.Enums;

namespace PainelBririLix.Application.Services;

public sealed partial class LicenseService
{
    // ── Uso normal: revalidação da licença salva localmente ──────────────────

    public async Task<LicenseResult> ValidarLicencaInstalacaoAsync(
        TipoInstalacao tipo,
        CancellationToken ct = default)
    {
        var hw = _fingerprint.Collect();
        var fingerprint = _fingerprint.Calculate(hw.PlacaMaeId, hw.BiosSerial, hw.SystemUUID);

        // Server installs fetch the server record with no fingerprint filter; workstations are
        // looked up by the fingerprint just computed, so a workstation whose hardware values
        // change no longer finds its row.
        var registro = tipo == TipoInstalacao.Servidor
            ? await _repository.GetServidorAsync(ct)
            : await _repository.GetByFingerprintAsync(fingerprint, ct);

        // Sem registro local → o chamador refaz o registro (primeiro acesso / login).
        if (registro is null)
            return LicenseResult.Reativar("Registro local não encontrado. Refaça o registro da instalação.");

        // A missing CNPJ goes to the API as an empty string rather than null.
        var cnpj = await _painel.ObterCnpjClienteAsync(ct) ?? string.Empty;

        ConfirmationResponse confirm;
        try
        {
            confirm = await _api.ConfirmAsync(new ConfirmationRequest
            {
                Fingerprint      = fingerprint,
                SerialInstalacao = registro.SerialInstalacao,
                Cnpj             = cnpj,
                Tipo             = TipoStr(tipo)
            }, ct);
        }
        catch (Exception ex) when (ex is not OperationCanceledException)
        {
            // Cancellation is not caught and propagates; any other failure, such as a network
            // error or timeout, is judged by the last confirmed access instead of blocking at
            // once.
            _logger.LogError(ex, "[LICENSE] Falha em GET /confirmation (revalidação).");
            return AvaliarFallback(registro);
        }

        var resultado = AvaliarConfirmacaoDiaria(confirm, tipo, registro.SerialInstalacao);
        // Only an Abrir result refreshes the stamp, so a refusal leaves the fallback window
        // counting from the last real confirmation; the stamp is written under the record's own
        // fingerprint, which for a server record can differ from the one computed above.
        if (resultado.Resultado == TipoResultadoLicenca.Abrir)
            await _repository.UpdateUltimoAcessoApiAsync(registro.Fingerprint, ct);
        return resultado;
    }

    // Sem API: abre enquanto o último acesso confirmado tiver menos de FallbackHoras.
    private LicenseResult AvaliarFallback(MachineRecord registro)
    {
        // The stored stamp is subtracted from UtcNow, so it must be UTC for the window to be
        // exact; a stamp exactly FallbackHoras old still opens because the test is <=, one second
        // more blocks, and a null stamp always blocks.
        if (registro.UltimoAcessoApi is DateTime ultimo
            && DateTime.UtcNow - ultimo <= TimeSpan.FromHours(FallbackHoras))
        {
            _logger.LogWarning("[LICENSE] API indisponível — abrindo pelo último acesso confirmado ({Ultimo:u}).", ultimo);
            return LicenseResult.Abrir();
        }
        return LicenseResult.Bloquear(
            $"Não foi possível validar a licença há mais de {FallbackHoras} horas. Verifique a conexão.");
    }

    // ── Ativação nova via /auth/activate ─────────────────────────────────────

    private async Task<LicenseResult> AtivacaoNovaAsync(
        HardwareData hw,
        string fingerprint,
        string serial,
        string cnpj,
        TipoInstalacao tipo,
        CancellationToken ct)
    {
        ActivationResponse ativacao;
        try
        {
            ativacao = await _api.ActivateAsync(new ActivationRequest
            {
                Fingerprint      = fingerprint,
                SerialInstalacao = serial,
                Cnpj             = cnpj,
                Tipo             = TipoStr(tipo),
                PlacaMaeId       = hw.PlacaMaeId,
                BiosSerial       = hw.BiosSerial,
                SystemUUID       = hw.SystemUUID,
                OsCaption        = hw.OsCaption,
                Rotulo           = hw.Rotulo
            }, ct);
        }
        catch (Exception ex) when (ex is not OperationCanceledException)
        {
            // Unlike revalidation, a failed activation call has no fallback and blocks right away.
            _logger.LogError(ex, "[LICENSE] Falha em /auth/activate.");
            return LicenseResult.Bloquear("Não foi possível ativar a instalação. Verifique a conexão.");
        }

        if (!ativacao.Sucesso)
        {
            _logger.LogWarning("[LICENSE] /auth/activate recusado. {Msg}", ativacao.Mensagem);
            return LicenseResult.Bloquear(string.IsNullOrWhiteSpace(ativacao.Mensagem)
                ? "Ativação recusada pelo servidor de licenças."
                : ativacao.Mensagem);
        }

        // Uma workstation nova aguarda a liberação do administrador, sem registro local.
        if (tipo == TipoInstalacao.Workstation)
            return LicenseResult.AguardarLiberacao(
                "Workstation cadastrada. Aguardando liberação pelo administrador.");

        // A non-blank serial generated by the API replaces the one typed in; otherwise the typed
        // serial is kept.
        var serialAtivo = string.IsNullOrWhiteSpace(ativacao.SerialGerado) ? serial : ativacao.SerialGerado;
        // The record is written only after success, so a failed or refused activation leaves
        // nothing local and the next revalidation returns Reativar.
        await PersistirRegistroAsync(hw, fingerprint, serialAtivo, cnpj, tipo, ct);
        return LicenseResult.Abrir();
    }
}
