/*
 * Tests for the license service's decision paths. They wire the real fingerprint service, license
 * repository and panel repository on a temporary database to a scripted license API. Each test
 * builds a Contexto and optionally seeds the client's CNPJ and a local machine record. It then
 * sets delegates on ApiFalsa to script the consultation, activation or confirmation replies.
 * Finally it checks the returned result, the request the service sent and what was persisted. Any
 * API operation a test leaves unscripted throws HttpRequestException and so behaves as a network
 * failure.
 */
using Microsoft.Extensions.Logging.Abstractions;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Interfaces;
using PainelBririLix.Application.Licensing;
using PainelBririLix.Application.Services;
using PainelBririLix.Domain.Entities;
using PainelBririLix.Domain.Enums;
using PainelBririLix.Domain.Interfaces;
using PainelBririLix.Infrastructure.Licensing;
using PainelBririLix.Infrastructure.Repositories;

namespace PainelBririLix.Tests;

public class LicenseServiceTests
{
    /// <summary>
    /// Fixed hardware returned by Coletor on every call, so the computed fingerprint stays the same
    /// across tests.
    /// </summary>
    private static readonly HardwareData Hw = new("MB1", "BIOS1", "UUID1", "Linux", "CAIXA-01");
    /// <summary>
    /// Fingerprint the service is expected to compute from Hw; requests and stored rows are
    /// compared against it.
    /// </summary>
    private const string Fp = "19e9bd38aebc50bc";

    /// <summary>
    /// Per-test setup that owns the temporary database and disposes it. The service shares
    /// Registros and banco.Painel with the test, so assertions read the same storage the service
    /// wrote to.
    /// </summary>
    private sealed class Contexto : IDisposable
    {
        public BancoTemp Banco { get; }
        public ApiFalsa Api { get; } = new();
        public LicenseRepository Registros { get; }
        public LicenseService Servico { get; }

        private Contexto(BancoTemp banco)
        {
            Banco = banco;
            Registros = new LicenseRepository(banco.Db);
            Servico = new LicenseService(new FingerprintService(new Coletor(), NullLogger<FingerprintService>.Instance),
                Registros, banco.Painel, Api, NullLogger<LicenseService>.Instance);
        }

        /// <summary>
        /// Saves a client row with the given CNPJ before the service is built. Passing null leaves
        /// no local CNPJ, which covers the branch that must refuse without calling the API.
        /// </summary>
        public static async Task<Contexto> CriarAsync(string? cnpj = "11222333000181")
        {
            var banco = await BancoTemp.CriarAsync();
            if (cnpj is not null) await banco.Painel.AtualizarClienteAsync(new ClienteDto { CnpjCliente = cnpj });
            return new Contexto(banco);
        }

        /// <summary>
        /// Writes a machine record under Fp with matching hardware fields. The default serial is
        /// the one whose masked form appears in the not-found message, and ultimoAcesso drives the
        /// offline fallback window.
        /// </summary>
        public Task SalvarRegistroAsync(string tipo, DateTime? ultimoAcesso, string serial = "SERIAL-123456789") =>
            Registros.SaveMachineAsync(new MachineRecord
            {
                Fingerprint = Fp, Tipo = tipo, PlacaMaeId = "MB1", BiosSerial = "BIOS1", SystemUUID = "UUID1",
                SerialInstalacao = serial, DataColeta = DateTime.UtcNow, UltimoAcessoApi = ultimoAcesso
            });

        public void Dispose() => Banco.Dispose();
    }

    [Fact]
    public async Task PrimeiroAcesso_MaquinaAtivaNaApiAbre()
    {
        using var c = await Contexto.CriarAsync();
        c.Api.Consulta = _ => new ConsultaResponse { Existe = true, StatusSerial = "ativa" };

        // The consultation must carry the locally stored CNPJ and the fingerprint computed from
        // Hw.
        var r = await c.Servico.ValidarPrimeiroAcessoAsync(TipoInstalacao.Workstation, "", "");

        Assert.Equal((true, TipoResultadoLicenca.Abrir), (r.Autorizado, r.Resultado));
        Assert.Equal(("11222333000181", Fp), (c.Api.UltimaConsulta!.Cnpj, c.Api.UltimaConsulta.Fingerprint));
    }

    [Fact]
    public async Task PrimeiroAcesso_RamosDeBloqueioEAtivacaoNova()
    {
        using var c = await Contexto.CriarAsync();
        // No API delegate is scripted yet, so any call throws, and the server install must end in
        // Bloquear.
        Assert.Equal(TipoResultadoLicenca.Bloquear, (await c.Servico.ValidarPrimeiroAcessoAsync(TipoInstalacao.Servidor, "", "")).Resultado);

        // An existing machine whose serial status is not active blocks.
        c.Api.Consulta = _ => new ConsultaResponse { Existe = true, StatusSerial = "DESATIVADO" };
        Assert.Equal(TipoResultadoLicenca.Bloquear, (await c.Servico.ValidarPrimeiroAcessoAsync(TipoInstalacao.Workstation, "", "")).Resultado);

        // A workstation that cannot reach the API blocks on first access; with no prior local
        // record there is no offline fallback.
        c.Api.Consulta = _ => throw new HttpRequestException("sem rede");
        Assert.Equal(TipoResultadoLicenca.Bloquear, (await c.Servico.ValidarPrimeiroAcessoAsync(TipoInstalacao.Workstation, "", "")).Resultado);

        // Máquina desconhecida → /auth/activate com os dados de hardware.
        c.Api.Consulta = _ => new ConsultaResponse { Existe = false };
        // A refused activation must pass the API's message through unchanged as the result
        // message.
        c.Api.Ativacao = _ => new ActivationResponse { Sucesso = false, Mensagem = "Licença não autorizada." };
        var recusada = await c.Servico.ValidarPrimeiroAcessoAsync(TipoInstalacao.Workstation, "", "");
        Assert.Equal((TipoResultadoLicenca.Bloquear, "Licença não autorizada."), (recusada.Resultado, recusada.Mensagem));
        var req = c.Api.UltimaAtivacao!;
        // The type travels as uppercase WORKSTATION and the serial as the empty string given;
        // every hardware field comes from Coletor.
        Assert.Equal((Fp, "", "11222333000181", "WORKSTATION", "MB1", "BIOS1", "UUID1", "Linux", "CAIXA-01"),
            (req.Fingerprint, req.SerialInstalacao, req.Cnpj, req.Tipo, req.PlacaMaeId, req.BiosSerial, req.SystemUUID, req.OsCaption, req.Rotulo));

        // Workstation nova ativada aguarda a liberação, sem registro local.
        c.Api.Ativacao = _ => new ActivationResponse { Sucesso = true };
        // A successful activation of a new workstation waits for release and must not create a
        // local record yet.
        Assert.Equal(TipoResultadoLicenca.AguardarLiberacao, (await c.Servico.ValidarPrimeiroAcessoAsync(TipoInstalacao.Workstation, "", "")).Resultado);
        Assert.False(await c.Servico.TemRegistroLocalAsync());
    }

    [Fact]
    public async Task Reativar_ServidorConfirmadoFicaGravadoComoOsReposLeem()
    {
        using var c = await Contexto.CriarAsync();
        // The record stores lowercase servidor while the confirmation must send SERVER, so the
        // test checks the mapping between them.
        await c.SalvarRegistroAsync("servidor", null);
        // Uppercase ATIVO must still count as active.
        c.Api.Confirmacao = _ => new ConfirmationResponse { Status = "ATIVO" };

        var r = await c.Servico.ReativarAsync("NOVO-SERIAL");

        Assert.Equal(TipoResultadoLicenca.Abrir, r.Resultado);
        Assert.Equal(("SERVER", "NOVO-SERIAL"), (c.Api.UltimaConfirmacao!.Tipo, c.Api.UltimaConfirmacao.SerialInstalacao));
        // After confirmation, the new serial and the server flag must be visible through the panel
        // repository's own reads and through GetServidorAsync.
        var id = await c.Banco.Painel.ObterIdWorkstationAsync(Fp);
        Assert.Equal(1, await c.Banco.Painel.ObterServidorWorkstationAsync(id));
        Assert.Equal("NOVO-SERIAL", await c.Banco.Painel.ObterSerialWorkstationAsync(Fp));
        Assert.Equal(Fp, (await c.Registros.GetServidorAsync())!.Fingerprint);
    }

    [Fact]
    public async Task Reativar_StatusDaConfirmacao()
    {
        using var c = await Contexto.CriarAsync();
        await c.SalvarRegistroAsync("workstation", null);

        // Each confirmation status gives a distinct result: active without access release waits,
        // desativado asks for reactivation, api_invalida blocks.
        c.Api.Confirmacao = _ => new ConfirmationResponse { Status = "ativo", LiberarAcesso = false };
        Assert.Equal(TipoResultadoLicenca.AguardarLiberacao, (await c.Servico.ReativarAsync("S")).Resultado);
        c.Api.Confirmacao = _ => new ConfirmationResponse { Status = "desativado" };
        Assert.Equal(TipoResultadoLicenca.Reativar, (await c.Servico.ReativarAsync("S")).Resultado);
        c.Api.Confirmacao = _ => new ConfirmationResponse { Status = "api_invalida" };
        Assert.Equal(TipoResultadoLicenca.Bloquear, (await c.Servico.ReativarAsync("S")).Resultado);

        // nao_existe falls through to a fresh activation. That activation uses the serial given to
        // ReativarAsync and the stored workstation type, and a refusal blocks.
        c.Api.Confirmacao = _ => new ConfirmationResponse { Status = "nao_existe" };
        c.Api.Ativacao = _ => new ActivationResponse { Sucesso = false };
        Assert.Equal(TipoResultadoLicenca.Bloquear, (await c.Servico.ReativarAsync("S")).Resultado);
        Assert.Equal(("S", "WORKSTATION"), (c.Api.UltimaAtivacao!.SerialInstalacao, c.Api.UltimaAtivacao.Tipo));
    }

    [Fact]
    public async Task Reativar_SemCnpjLocalNaoChamaApi()
    {
        // Without a local CNPJ the service blocks before any confirmation request is made.
        using var c = await Contexto.CriarAsync(cnpj: null);
        Assert.Equal(TipoResultadoLicenca.Bloquear, (await c.Servico.ReativarAsync("S")).Resultado);
        Assert.Null(c.Api.UltimaConfirmacao);
    }

    [Fact]
    public async Task ValidarLicencaInstalacao_ConfirmaERegistraUltimoAcesso()
    {
        using var c = await Contexto.CriarAsync();
        await c.SalvarRegistroAsync("servidor", null);
        c.Api.Confirmacao = _ => new ConfirmationResponse { Status = "ativo" };

        var r = await c.Servico.ValidarLicencaInstalacaoAsync(TipoInstalacao.Servidor);

        Assert.Equal(TipoResultadoLicenca.Abrir, r.Resultado);
        Assert.Equal(("SERIAL-123456789", "SERVER"), (c.Api.UltimaConfirmacao!.SerialInstalacao, c.Api.UltimaConfirmacao.Tipo));
        // A confirmed check stamps UltimoAcessoApi with the current UTC time, which the offline
        // fallback later measures from.
        Assert.InRange((await c.Registros.GetByFingerprintAsync(Fp))!.UltimoAcessoApi!.Value, DateTime.UtcNow.AddMinutes(-1), DateTime.UtcNow);
    }

    [Fact]
    public async Task ValidarLicencaInstalacao_SemRegistroNaoExisteEFallbackSemApi()
    {
        using var c = await Contexto.CriarAsync();
        // With no local record at all, the result is a reactivation request, and no API delegate
        // is needed.
        Assert.Equal(TipoResultadoLicenca.Reativar, (await c.Servico.ValidarLicencaInstalacaoAsync(TipoInstalacao.Workstation)).Resultado);

        await c.SalvarRegistroAsync("workstation", DateTime.UtcNow.AddHours(-2));
        c.Api.Confirmacao = _ => new ConfirmationResponse { Status = "nao_existe" };
        var naoExiste = await c.Servico.ValidarLicencaInstalacaoAsync(TipoInstalacao.Workstation);
        // The not-found message masks the serial down to its last six characters: SERIAL-123456789
        // becomes *****456789.
        Assert.Equal((TipoResultadoLicenca.Reativar, "Registro não encontrado. Serial: *****456789"), (naoExiste.Resultado, naoExiste.Mensagem));

        // Sem API: abre dentro de FallbackHoras (24 h) do último acesso confirmado; depois bloqueia.
        c.Api.Confirmacao = _ => throw new HttpRequestException("sem rede");
        // The record written two hours ago is inside the 24-hour window, so a network failure
        // still opens.
        Assert.Equal(TipoResultadoLicenca.Abrir, (await c.Servico.ValidarLicencaInstalacaoAsync(TipoInstalacao.Workstation)).Resultado);
        // Rewriting the record at 25 hours puts it outside the window, and the same failure now
        // blocks.
        await c.SalvarRegistroAsync("workstation", DateTime.UtcNow.AddHours(-25));
        Assert.Equal(TipoResultadoLicenca.Bloquear, (await c.Servico.ValidarLicencaInstalacaoAsync(TipoInstalacao.Workstation)).Resultado);
    }

    private sealed class Coletor : IMachineInfoCollector
    {
        public HardwareData Coletar() => Hw;
    }

    /// <summary>Dublê de ILicenseApiClient: responde pelo delegate de cada operação e guarda o último pedido.</summary>
    private sealed class ApiFalsa : ILicenseApiClient
    {
        /// <summary>
        /// The default delegates throw, so an operation a test leaves unscripted looks like a
        /// network failure.
        /// </summary>
        public Func<ConsultaRequest, ConsultaResponse> Consulta { get; set; } = _ => throw new HttpRequestException();
        public Func<ActivationRequest, ActivationResponse> Ativacao { get; set; } = _ => throw new HttpRequestException();
        public Func<ConfirmationRequest, ConfirmationResponse> Confirmacao { get; set; } = _ => throw new HttpRequestException();
        public ConsultaRequest? UltimaConsulta { get; private set; }
        public ActivationRequest? UltimaAtivacao { get; private set; }
        public ConfirmationRequest? UltimaConfirmacao { get; private set; }

        /// <summary>
        /// The request is recorded before the delegate runs, so it is kept even when the delegate
        /// throws. A throwing delegate makes the method throw directly rather than return a faulted
        /// task.
        /// </summary>
        public Task<ConsultaResponse> ConsultarAsync(ConsultaRequest request, CancellationToken ct = default)
        { UltimaConsulta = request; return Task.FromResult(Consulta(request)); }
        public Task<ActivationResponse> ActivateAsync(ActivationRequest request, CancellationToken ct = default)
        { UltimaAtivacao = request; return Task.FromResult(Ativacao(request)); }
        public Task<ConfirmationResponse> ConfirmAsync(ConfirmationRequest request, CancellationToken ct = default)
        { UltimaConfirmacao = request; return Task.FromResult(Confirmacao(request)); }
    }
}
