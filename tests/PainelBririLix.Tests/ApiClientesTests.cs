using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.Json;
using Microsoft.Extensions.Logging.Abstractions;
using Microsoft.Extensions.Options;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Licensing;
using PainelBririLix.Application.Services;
using PainelBririLix.Domain.Entities;
using PainelBririLix.Domain.Enums;
using PainelBririLix.Domain.Interfaces;
using PainelBririLix.Infrastructure.Http;
using PainelBririLix.Infrastructure.Licensing;
using PainelBririLix.Infrastructure.Repositories;

namespace PainelBririLix.Tests;

/// <summary>
/// Sobe o stand-in stubs/ApiBririLix (já compilado pela referência do projeto de testes) numa porta livre.
/// </summary>
public sealed class ApiBririLixFixture : IDisposable
{
    private readonly Process _processo;
    public string BaseUrl { get; }

    public ApiBririLixFixture()
    {
        var porta = PortaLivre();
        BaseUrl = $"http://127.0.0.1:{porta}";
        var raiz = new DirectoryInfo(AppContext.BaseDirectory);
        while (!File.Exists(Path.Combine(raiz.FullName, "PainelBririLix.sln"))) raiz = raiz.Parent!;
        var dll = Directory.GetFiles(Path.Combine(raiz.FullName, "stubs", "ApiBririLix", "bin"), "ApiBririLix.dll",
                                     SearchOption.AllDirectories).OrderByDescending(File.GetLastWriteTimeUtc).First();
        _processo = Process.Start(new ProcessStartInfo("dotnet", $"\"{dll}\" --urls {BaseUrl}")
        {
            RedirectStandardOutput = true,
            RedirectStandardError = true
        })!;
        _processo.BeginOutputReadLine();
        _processo.BeginErrorReadLine();
        for (var espera = Stopwatch.StartNew(); ; Thread.Sleep(200))
        {
            try { using var tcp = new TcpClient("127.0.0.1", porta); return; }
            catch (SocketException) when (espera.Elapsed < TimeSpan.FromSeconds(30) && !_processo.HasExited) { }
        }
    }

    public static int PortaLivre()
    {
        var l = new TcpListener(IPAddress.Loopback, 0);
        l.Start();
        var porta = ((IPEndPoint)l.LocalEndpoint).Port;
        l.Stop();
        return porta;
    }

    public void Dispose()
    {
        _processo.Kill(true);
        _processo.Dispose();
    }
}

public sealed class ApiClientesTests(ApiBririLixFixture api) : IClassFixture<ApiBririLixFixture>
{
    private const string Cnpj = "11222333000181";
    private const string LoginValido = """{"login":"contato@escritorioexemplo.com.br","senha":"exemplo123"}""";
    private static readonly JsonSerializerOptions Web = new(JsonSerializerDefaults.Web);

    private static IOptions<BririLixApiOptions> Opcoes(string url) => Options.Create(new BririLixApiOptions { BaseUrl = url });

    [Fact]
    public async Task Login_aceito_devolve_o_cliente_e_senha_errada_e_recusada()
    {
        var cliente = new BririLixApiClient(Opcoes(api.BaseUrl));

        var aceito = await cliente.AutenticarAsync(LoginValido);
        var recusado = await cliente.AutenticarAsync("""{"login":"contato@escritorioexemplo.com.br","senha":"errada"}""");

        Assert.True(aceito.Sucesso);
        var dto = JsonSerializer.Deserialize<ClienteDto>(aceito.Conteudo, Web)!;
        Assert.Equal(Cnpj, dto.CnpjCliente);
        Assert.Equal(2, dto.ProdutosContratados.Count);
        Assert.StartsWith(api.BaseUrl + "/downloads/", dto.ProdutosContratados[0].LinkDownload);
        Assert.False(recusado.Sucesso);
        Assert.Contains("inválidos", recusado.Conteudo);
    }

    [Fact]
    public async Task Reautenticacao_diaria_aceita_o_token_do_PAINEL_e_recusa_outro()
    {
        var cripto = new CriptografiaService();
        var cliente = new BririLixApiClient(Opcoes(api.BaseUrl));

        // O painel WinForms calcula o mesmo token (SHA-256 de "cnpj|produto").
        Assert.Equal("f582d3e4bdff8b422feda0c0bc4c609366f5f0047fbfd089abfbb4c5539a0579", cripto.GerarToken(Cnpj, "PAINEL"));
        var aceito = await cliente.AutenticarDiaAsync(JsonSerializer.Serialize(new { hash = cripto.GerarToken(Cnpj, "PAINEL") }));
        var recusado = await cliente.AutenticarDiaAsync(JsonSerializer.Serialize(new { hash = cripto.GerarToken(Cnpj, "OUTRO") }));

        Assert.True(aceito.Sucesso);
        Assert.Equal(Cnpj, JsonSerializer.Deserialize<ClienteDto>(aceito.Conteudo, Web)!.CnpjCliente);
        Assert.False(recusado.Sucesso);
    }

    [Fact]
    public async Task Toda_chamada_de_licenca_e_serial_e_recusada()
    {
        var cliente = new BririLixApiClient(Opcoes(api.BaseUrl));
        var licencas = new LicenseApiClient(Opcoes(api.BaseUrl));
        const string serial = """{"serialKey":"ABC-123","cnpjCliente":"11222333000181","codigoProduto":"GD-ESCRITAFISCAL"}""";

        foreach (var chamada in new Func<string, CancellationToken, Task<ApiResponse>>[]
                 { cliente.AutenticarSerialInstalacaoAsync, cliente.ConsultarMaquinaAsync,
                   cliente.ValidarSerialAcessoAsync, cliente.AtivarWorkstationServidorAsync })
            Assert.False((await chamada(serial, default)).Sucesso);

        Assert.False((await licencas.ConsultarAsync(new ConsultaRequest { Cnpj = Cnpj, Fingerprint = "0123456789abcdef" })).Existe);
        var ativacao = await licencas.ActivateAsync(new ActivationRequest { Cnpj = Cnpj, Fingerprint = "0123456789abcdef" });
        Assert.False(ativacao.Sucesso);
        Assert.NotEmpty(ativacao.Mensagem);
        var confirmacao = await licencas.ConfirmAsync(new ConfirmationRequest { Cnpj = Cnpj, Fingerprint = "0123456789abcdef" });
        Assert.Equal("bloqueado", confirmacao.Status);
        Assert.False(confirmacao.LiberarAcesso);
    }

    [Fact]
    public async Task Resposta_HTML_na_confirmacao_vira_api_invalida()
    {
        var porta = ApiBririLixFixture.PortaLivre();
        using var html = new HttpListener();
        html.Prefixes.Add($"http://127.0.0.1:{porta}/");
        html.Start();
        var servidor = Task.Run(async () =>
        {
            var ctx = await html.GetContextAsync();
            ctx.Response.ContentType = "text/html";
            await ctx.Response.OutputStream.WriteAsync(Encoding.UTF8.GetBytes("<html><body>502 Bad Gateway</body></html>"));
            ctx.Response.Close();
        });

        var confirmacao = await new LicenseApiClient(Opcoes($"http://127.0.0.1:{porta}")).ConfirmAsync(new ConfirmationRequest());
        await servidor;

        Assert.Equal("api_invalida", confirmacao.Status);
    }

    [Fact]
    public async Task Servidor_fora_do_ar_da_a_mensagem_que_o_login_reconhece()
    {
        var cliente = new BririLixApiClient(Opcoes($"http://127.0.0.1:{ApiBririLixFixture.PortaLivre()}"));

        var resposta = await cliente.AutenticarAsync(LoginValido);

        Assert.False(resposta.Sucesso);
        Assert.Contains("Servidor de autenticação não encontrado", resposta.Conteudo);
    }

    [Fact]
    public async Task LicenseService_pelo_cliente_real_termina_bloqueado()
    {
        using var banco = await BancoTemp.CriarAsync();
        var login = await new BririLixApiClient(Opcoes(api.BaseUrl)).AutenticarAsync(LoginValido);
        await banco.Painel.AtualizarClienteAsync(JsonSerializer.Deserialize<ClienteDto>(login.Conteudo, Web)!);
        var fingerprint = new FingerprintService(new MaquinaFixa(), NullLogger<FingerprintService>.Instance);
        var registros = new LicenseRepository(banco.Db);
        var servico = new LicenseService(fingerprint, registros, banco.Painel, new LicenseApiClient(Opcoes(api.BaseUrl)),
                                         NullLogger<LicenseService>.Instance);

        var primeiro = await servico.ValidarPrimeiroAcessoAsync(TipoInstalacao.Workstation, "", "");

        Assert.Equal((false, TipoResultadoLicenca.Bloquear), (primeiro.Autorizado, primeiro.Resultado));
        Assert.False(await servico.TemRegistroLocalAsync());

        var hw = fingerprint.Collect();
        await registros.SaveMachineAsync(new MachineRecord
        {
            Fingerprint = fingerprint.Calculate(hw.PlacaMaeId, hw.BiosSerial, hw.SystemUUID),
            SerialInstalacao = "SERIAL-0001", DataColeta = DateTime.UtcNow, UltimoAcessoApi = DateTime.UtcNow
        });
        var rotina = await servico.ValidarLicencaInstalacaoAsync(TipoInstalacao.Workstation);

        Assert.Equal((false, TipoResultadoLicenca.Bloquear), (rotina.Autorizado, rotina.Resultado));
    }

    [Fact]
    public void Senha_lembrada_volta_a_ser_lida_e_texto_alheio_da_vazio()
    {
        var cripto = new CriptografiaService();

        var cifrada = cripto.Criptografar("exemplo123");

        Assert.NotEqual("exemplo123", cifrada);
        Assert.Equal("exemplo123", cripto.Descriptografar(cifrada));
        Assert.Equal(string.Empty, cripto.Descriptografar("exemplo123"));
    }

    private sealed class MaquinaFixa : IMachineInfoCollector
    {
        public HardwareData Coletar() => new("MB-01", "BIOS-01", "UUID-01", "Debian", "Estação 1");
    }
}
