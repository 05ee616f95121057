using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using System.Text;
using Microsoft.Extensions.Logging.Abstractions;
using Microsoft.Extensions.Options;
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
        // Searches every subfolder of bin, so Debug, Release or several target frameworks may each
        // hold a copy; the most recently written DLL wins.
        var dll = Directory.GetFiles(Path.Combine(raiz.FullName, "stubs", "ApiBririLix", "bin"), "ApiBririLix.dll",
                                     SearchOption.AllDirectories).OrderByDescending(File.GetLastWriteTimeUtc).First();
        _processo = Process.Start(new ProcessStartInfo("dotnet", $"\"{dll}\" --urls {BaseUrl}")
        {
            RedirectStandardOutput = true,
            RedirectStandardError = true
        })!;
        // Starting asynchronous reads keeps the redirected stdout and stderr pipes drained, so the
        // child process cannot stall on a full pipe buffer.
        _processo.BeginOutputReadLine();
        _processo.BeginErrorReadLine();
        // Tries a connection every 200 ms, and the first success returns from the constructor. The
        // exception filter swallows the SocketException only while less than 30 seconds have
        // passed and the process is still running. Otherwise the exception escapes and the fixture
        // fails to construct.
        for (var espera = Stopwatch.StartNew(); ; Thread.Sleep(200))
        {
            try { using var tcp = new TcpClient("127.0.0.1", porta); return; }
            catch (SocketException) when (espera.Elapsed < TimeSpan.FromSeconds(30) && !_processo.HasExited) { }
        }
    }

    /// <summary>
    /// Binding to port 0 makes the OS choose an unused port. The listener is stopped at once so the
    /// caller can bind that same number.
    /// </summary>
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
        // Passing true kills the whole tree, meaning the dotnet host and any processes it started,
        // not just the top process.
        _processo.Kill(true);
        _processo.Dispose();
    }
}

public sealed class ApiClientesTests(ApiBririLixFixture api) : IClassFixture<ApiBririLixFixture>
{
    private static IOptions<BririLixApiOptions> Opcoes(string url) => Options.Create(new BririLixApiOptions { BaseUrl = url });

    [Fact]
    public async Task Resposta_HTML_na_confirmacao_vira_api_invalida()
    {
        // Uses its own listener rather than the fixture, because the point is a reply that is not
        // the API's format: a text/html body answering exactly one request.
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
        // Awaiting the server task makes any failure inside the listener surface in the test.
        await servidor;

        Assert.Equal("api_invalida", confirmacao.Status);
    }

    [Fact]
    public async Task LicenseService_pelo_cliente_real_termina_bloqueado()
    {
        using var banco = await BancoTemp.CriarAsync();
        var fingerprint = new FingerprintService(new MaquinaFixa(), NullLogger<FingerprintService>.Instance);
        var registros = new LicenseRepository(banco.Db);
        var servico = new LicenseService(fingerprint, registros, banco.Painel, new LicenseApiClient(Opcoes(api.BaseUrl)),
                                         NullLogger<LicenseService>.Instance);

        // The first access here must leave nothing behind. Besides being blocked, no local record
        // may exist afterwards, as the next assertion checks.
        var primeiro = await servico.ValidarPrimeiroAcessoAsync(TipoInstalacao.Workstation, "", "");

        Assert.Equal((false, TipoResultadoLicenca.Bloquear), (primeiro.Autorizado, primeiro.Resultado));
        Assert.False(await servico.TemRegistroLocalAsync());

        var hw = fingerprint.Collect();
        // Stores a machine record whose fingerprint is computed from the same fixed hardware the
        // service will collect, so the routine check below runs with a local record present and
        // still ends blocked.
        await registros.SaveMachineAsync(new MachineRecord
        {
            Fingerprint = fingerprint.Calculate(hw.PlacaMaeId, hw.BiosSerial, hw.SystemUUID),
            SerialInstalacao = "SERIAL-0001", DataColeta = DateTime.UtcNow, UltimoAcessoApi = DateTime.UtcNow
        });
        var rotina = await servico.ValidarLicencaInstalacaoAsync(TipoInstalacao.Workstation);

        Assert.Equal((false, TipoResultadoLicenca.Bloquear), (rotina.Autorizado, rotina.Resultado));
    }

    /// <summary>
    /// Fixed hardware values make the fingerprint identical on every run and every machine.
    /// </summary>
    private sealed class MaquinaFixa : IMachineInfoCollector
    {
        public HardwareData Coletar() => new("MB-01", "BIOS-01", "UUID-01", "Debian", "Estação 1");
    }
}
