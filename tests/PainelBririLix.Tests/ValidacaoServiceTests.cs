/*
 * Tests for the validation service as the panel assembles it. Criar wires it to a temporary
 * database, a session with fixed hardware values, the real sync service, both HTTP clients and the
 * encryption service. Most tests talk to the API provided by ApiBririLixFixture. The rest use
 * Criar's default URL, either to check the unreachable-API message or because only local storage
 * is involved. Together they cover login, daily sync, password reset, server and serial
 * activation, workstation registration and release, remembered credentials, and the license
 * repository's rewrite rules.
 */
using Dapper;
using Microsoft.Extensions.Logging.Abstractions;
using Microsoft.Extensions.Options;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Services;
using PainelBririLix.Domain.Entities;
using PainelBririLix.Infrastructure.Http;
using PainelBririLix.Infrastructure.Repositories;

namespace PainelBririLix.Tests;

/// <summary>
/// The fixture is created once and shared by every test in this class.
/// </summary>
public class ValidacaoServiceTests(ApiBririLixFixture api) : IClassFixture<ApiBririLixFixture>
{
    /// <summary>
    /// CNPJ known to the fixture's API; Email is the login it accepts.
    /// </summary>
    private const string Cnpj = "11222333000181";
    private const string Email = "contato@escritorioexemplo.com.br";

    /// <summary>ValidacaoService como o painel o monta, sobre o banco temporário e a API em <paramref name="urlApi"/>.</summary>
    internal static ValidacaoService Criar(BancoTemp b, string urlApi = "http://localhost:1")
    {
        var api = Options.Create(new BririLixApiOptions { BaseUrl = urlApi });
        // The fixed fingerprint and hardware values are what the workstation tests later expect to
        // find stored.
        b.Sessao.Fingerprint = "fp-0001";
        (b.Sessao.PlacaMaeId, b.Sessao.BiosSerial, b.Sessao.SystemUuid, b.Sessao.SistemaOperacional) = ("MB1", "BIOS1", "UUID1", "Linux");
        return new ValidacaoService(b.Painel,
            new SincronizacaoService(b.Painel, b.Sessao, NullLogger<SincronizacaoService>.Instance),
            new BririLixApiClient(api), new LicenseApiClient(api), new CriptografiaService(), b.Sessao,
            NullLogger<ValidacaoService>.Instance);
    }

    [Fact]
    public async Task Login_PreencheOClienteDaSessaoEGravaOsDadosLocais()
    {
        using var b = await BancoTemp.CriarAsync();
        var servico = Criar(b, api.BaseUrl);

        // A successful login fills the session client and stores both contracted products locally.
        // Afterwards neither first access nor daily sync is pending.
        var r = await servico.ValidaUsuarioApiAsync(Email, "exemplo123");

        Assert.True(r.Sucesso, r.Mensagem);
        Assert.Equal((Cnpj, 2), (b.Sessao.Cliente!.CnpjCliente, b.Sessao.Cliente.ProdutosContratados.Count));
        Assert.Equal(2, (await b.Painel.BuscarClienteAsync()).ProdutosContratados.Count);
        Assert.False(await servico.ValidaPrimeiroAcessoAsync());
        Assert.False(await servico.SincronizacaoDiariaNecessariaAsync());
    }

    [Fact]
    public async Task Login_SenhaErradaDaAMensagemDaApiENaoGravaNada()
    {
        using var b = await BancoTemp.CriarAsync();
        var servico = Criar(b, api.BaseUrl);

        // A wrong password returns the API's own message and stores no CNPJ, so first access is
        // still pending.
        var r = await servico.ValidaUsuarioApiAsync(Email, "errada");

        Assert.Equal((false, "Usuário ou senha inválidos."), (r.Sucesso, r.Mensagem));
        Assert.True(await servico.ValidaPrimeiroAcessoAsync());
    }

    [Fact]
    public async Task SincronizarDiariamente_ReautenticaPeloCnpjLocalEGravaOAcessoDeHoje()
    {
        using var b = await BancoTemp.CriarAsync();
        var servico = Criar(b, api.BaseUrl);
        // A fresh database has no last access, so daily sync is due.
        Assert.True(await servico.SincronizacaoDiariaNecessariaAsync());
        await servico.ValidaUsuarioApiAsync(Email, "exemplo123");
        using var conn = b.Db.CreateConnection();
        // Setting the last access back to yesterday's midnight, in text form, makes daily sync due
        // again.
        await conn.ExecuteAsync("UPDATE configuracao_painel SET data_ultimo_acesso = @d",
            new { d = DateTime.Today.AddDays(-1).ToString("yyyy-MM-dd HH:mm:ss") });
        Assert.True(await servico.SincronizacaoDiariaNecessariaAsync());

        // Daily sync re-authenticates by the stored CNPJ without credentials and records today's
        // access.
        Assert.True((await servico.SincronizarDiariamenteAsync()).Sucesso);
        Assert.False(await servico.SincronizacaoDiariaNecessariaAsync());

        // With a CNPJ the API does not know, daily sync fails with a message asking for a new
        // login.
        await conn.ExecuteAsync("UPDATE cliente SET cnpj_cliente = '99999999000199'");
        var desconhecido = await servico.SincronizarDiariamenteAsync();
        Assert.Equal((false, "Cliente não encontrado. Faça o login novamente."), (desconhecido.Sucesso, desconhecido.Mensagem));
    }

    [Fact]
    public async Task CredenciaisLembradas_SobrevivemASincronizacaoDiaria()
    {
        using var b = await BancoTemp.CriarAsync();
        var servico = Criar(b, api.BaseUrl);
        await servico.ValidaUsuarioApiAsync(Email, "exemplo123");
        await servico.SalvarCredenciaisLembrarAsync(Email, "exemplo123");

        // Remembered credentials must survive the sync's rewrite of the local data.
        Assert.True((await servico.SincronizarDiariamenteAsync()).Sucesso);

        Assert.Equal((Email, "exemplo123"), (await servico.CarregarCredenciaisLembrarAsync())!.Value);
    }

    [Fact]
    public async Task ResetarSenha_DaAMensagemDaApiNosDoisCasos()
    {
        using var b = await BancoTemp.CriarAsync();
        var servico = Criar(b, api.BaseUrl);

        // Reset succeeds only when e-mail and CNPJ match. The accepted reply carries its text in
        // Dados, the refused one in Mensagem.
        var aceito = await servico.ResetarSenhaAsync(Email, Cnpj);
        var recusado = await servico.ResetarSenhaAsync(Email, "00000000000000");

        Assert.True(aceito.Sucesso);
        Assert.Contains("redefinir a senha", aceito.Dados);
        Assert.Equal((false, "E-mail ou CNPJ/CPF não conferem com o cadastro."), (recusado.Sucesso, recusado.Mensagem));
    }

    [Fact]
    public async Task SerialEServidor_ApiDeLicencaRecusaTudo()
    {
        using var b = await BancoTemp.CriarAsync();
        var servico = Criar(b, api.BaseUrl);
        await servico.ValidaUsuarioApiAsync(Email, "exemplo123");

        // The fixture's license API refuses serial activation.
        var ativacao = await servico.ValidarEAtivarSerialServidorAsync("SERIAL-1", Cnpj, new HardwareData("MB1", "BIOS1", "UUID1", "Linux", "SRV"));
        Assert.False(ativacao.Sucesso);
        Assert.StartsWith("Licença não autorizada", ativacao.Mensagem);

        // A workstation não recebe serial do servidor; o login do servidor segue (nenhum servidor cadastrado).
        var servidor = await servico.ValidarServidorNaApiAsync();
        // With no server registered at the API, no serial comes back, and the server checks and
        // activation all fail.
        Assert.Equal((false, (string?)null), (servidor.Sucesso, servidor.Dados));
        Assert.False((await servico.ServidorJaExisteNaApiAsync()).Sucesso);
        Assert.False((await servico.AtivarRegistroServidorAsync(1, "BL-0101")).Sucesso);
    }

    [Fact]
    public async Task Login_ApiInacessivelDaOTextoDeServidorNaoEncontrado()
    {
        using var b = await BancoTemp.CriarAsync();
        // Criar's default URL gets no answer here, so login must report the authentication server
        // as not found and store no CNPJ.
        var r = await Criar(b).ValidaUsuarioApiAsync("contato@escritorioexemplo.com.br", "exemplo123");

        Assert.False(r.Sucesso);
        Assert.StartsWith("Servidor de autenticação não encontrado", r.Mensagem);
        Assert.Null(await b.Painel.ObterCnpjClienteAsync());
    }

    [Fact]
    public async Task PrimeiroAcesso_SemCnpjLocalSimComCnpjNaoECarregaOCliente()
    {
        using var b = await BancoTemp.CriarAsync();
        var servico = Criar(b);
        // No local CNPJ means first access. Once a client row exists the check returns false and
        // loads that client into the session.
        Assert.True(await servico.ValidaPrimeiroAcessoAsync());

        await b.Painel.AtualizarClienteAsync(new ClienteDto { CnpjCliente = Cnpj, RazaoSocial = "Escritório" });

        Assert.False(await servico.ValidaPrimeiroAcessoAsync());
        Assert.Equal("Escritório", b.Sessao.Cliente!.RazaoSocial);
    }

    [Fact]
    public async Task Workstation_RegistroIdRotuloAcessoEVersaoPelaFingerprintDaSessao()
    {
        using var b = await BancoTemp.CriarAsync();
        var servico = Criar(b);
        // Before registration, the id lookup for the session fingerprint returns 0.
        Assert.Equal(0, await servico.ObterIdWorkstationAsync());

        // Registration takes the fingerprint and hardware from the session; without a type
        // argument it stores workstation.
        await servico.RegistrarWorkstationAsync("Caixa 1");
        var id = await servico.ObterIdWorkstationAsync();

        var ws = Assert.Single(await servico.ListarWorkstationsAsync());
        Assert.Equal((id, "fp-0001", "MB1", "BIOS1", "UUID1", "Linux", "workstation"),
            (ws.Id, ws.Fingerprint, ws.PlacaMaeId, ws.BiosSerial, ws.SystemUuid, ws.SistemaOperacional, ws.Tipo));
        Assert.Equal("Caixa 1", await servico.ObterRotuloWorkstationAsync(id));

        // Workstation nova espera a liberação; liberada, entra.
        Assert.False(await servico.AcessoPermitidoAsync(id));
        await servico.AtualizarLiberarAcessoWorkstationAsync(id, 1);
        Assert.True(await servico.AcessoPermitidoAsync(id));

        // A workstation with no stored version gives an empty UUID rather than null.
        Assert.Equal("", await servico.ObterVersaoUuidWorkstationAsync(id));
        await servico.AtualizarVersaoWorkstationAsync(id, "uuid-atual", "3.0.0");
        Assert.Equal("uuid-atual", await servico.ObterVersaoUuidWorkstationAsync(id));

        // O servidor se registra já liberado.
        await servico.RegistrarWorkstationAsync("SRV", "servidor");
        // Registering again with the same fingerprint keeps the existing row and id, and the
        // server type sets the admin flag to 1.
        Assert.Equal(id, await servico.ObterIdWorkstationAsync());
        Assert.Equal(1, await servico.ObterAdminWorkstationAsync(id));
    }

    [Fact]
    public async Task SerialDoServidor_GravadoAntesDoRegistroCriaALinhaDaMaquina()
    {
        using var b = await BancoTemp.CriarAsync();
        var servico = Criar(b);
        Assert.Equal("", await servico.ObterSerialServidorAsync());

        // Saving the serial before any registration creates the machine row. The later server
        // registration keeps that serial and marks the row as server.
        await servico.SalvarSerialInstalacaoAsync(b.Sessao.Fingerprint, "SERIAL-1");
        await servico.RegistrarWorkstationAsync("SRV", "servidor");

        Assert.Equal("SERIAL-1", await servico.ObterSerialServidorAsync());
        Assert.Equal(1, await servico.ObterServidorWorkstationAsync(await servico.ObterIdWorkstationAsync()));
    }

    [Fact]
    public async Task CredenciaisLembradas_GravadasCifradasEVoltamEmTextoPlano()
    {
        using var b = await BancoTemp.CriarAsync();
        var servico = Criar(b);
        // Credentials are stored in the configuration row. Until they are saved, loading returns
        // null.
        await b.Painel.AtualizarConfiguracaoAsync(new ConfiguracaoDto { CnpjCliente = Cnpj });
        Assert.Null(await servico.CarregarCredenciaisLembrarAsync());

        await servico.SalvarCredenciaisLembrarAsync("contato@escritorioexemplo.com.br", "exemplo123");

        using (var conn = b.Db.CreateConnection())
        {
            // The stored column never holds the plain password; only the service's decryption
            // recovers it.
            var gravada = await conn.ExecuteScalarAsync<string>("SELECT login_senha_enc FROM configuracao_painel");
            Assert.False(string.IsNullOrEmpty(gravada));
            Assert.DoesNotContain("exemplo123", gravada);
        }
        Assert.Equal(("contato@escritorioexemplo.com.br", "exemplo123"), (await servico.CarregarCredenciaisLembrarAsync())!.Value);

        await servico.LimparCredenciaisLembrarAsync();
        Assert.Null(await servico.CarregarCredenciaisLembrarAsync());
    }

    [Fact]
    public async Task LicenseRepository_RegravarMantemRotuloSerialEFlagsELeTodasAsColunas()
    {
        using var b = await BancoTemp.CriarAsync();
        var repo = new LicenseRepository(b.Db);
        Assert.True(await repo.IsEmptyAsync());

        // The UTC collection time must come back exactly as written.
        var coleta = new DateTime(2026, 12, 1, 8, 0, 0, DateTimeKind.Utc);
        await repo.SaveMachineAsync(new MachineRecord
        {
            Fingerprint = "fp", Tipo = "workstation", PlacaMaeId = "MB", BiosSerial = "BIOS", SystemUUID = "UUID",
            SistemaOperacional = "Win", Rotulo = "Caixa", SerialInstalacao = "S1", DataColeta = coleta
        });
        // The release flag is set through the panel repository between the two saves.
        await b.Painel.AtualizarLiberarAcessoWorkstationAsync(await b.Painel.ObterIdWorkstationAsync("fp"), 1);
        // The second save leaves label and serial unset and changes only the motherboard id. The
        // id is replaced, while label, serial and the release flag are kept.
        await repo.SaveMachineAsync(new MachineRecord { Fingerprint = "fp", Tipo = "workstation", PlacaMaeId = "MB2", DataColeta = coleta });

        var r = (await repo.GetByFingerprintAsync("fp"))!;
        Assert.Equal(("MB2", "Caixa", "S1", 1, coleta, (DateTime?)null),
            (r.PlacaMaeId, r.Rotulo, r.SerialInstalacao, r.LiberarAcesso, r.DataColeta, r.UltimoAcessoApi));
        Assert.False(await repo.IsEmptyAsync());
        // A workstation-type row is never returned as the server, and an unknown fingerprint
        // returns null.
        Assert.Null(await repo.GetServidorAsync());
        Assert.Null(await repo.GetByFingerprintAsync("outra"));
    }
}
