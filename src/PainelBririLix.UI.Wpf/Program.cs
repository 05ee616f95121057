using System.IO;
using System.Windows;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.DependencyInjection;
using PainelBririLix.Application.Interfaces;
using PainelBririLix.Application.Repositories;
using PainelBririLix.Application.Services;
using PainelBririLix.Application.Session;
using PainelBririLix.Domain.Interfaces;
using PainelBririLix.Infrastructure.Configuration;
using PainelBririLix.Infrastructure.Data;
using PainelBririLix.Infrastructure.Http;
using PainelBririLix.Infrastructure.Licensing;
using PainelBririLix.Infrastructure.Local;
using PainelBririLix.Infrastructure.Repositories;
using PainelBririLix.Infrastructure.Services;
using PainelBririLix.UI.Wpf.Infrastructure;
using PainelBririLix.UI.Wpf.Views;
using Serilog;

namespace PainelBririLix.UI.Wpf;

/// <summary>
/// Início do painel WPF: monta o container, preenche a sessão com os dados desta máquina, garante
/// o banco local e entrega o controle ao <see cref="ApplicationHost"/>.
/// </summary>
public static class Program
{
    [STAThread]
    public static int Main()
    {
        Log.Logger = new LoggerConfiguration()
            .MinimumLevel.Debug()
            .WriteTo.File(Path.Combine(AppContext.BaseDirectory, "logs", "painel-.log"),
                rollingInterval: RollingInterval.Day)
            .CreateLogger();

        try
        {
            var configuracao = new ConfigurationBuilder()
                .SetBasePath(AppContext.BaseDirectory)
                .AddJsonFile("appsettings.json", optional: true)
                .Build();

            var instalacao = CriarConfiguracaoInstalacao();

            // A workstation whose share could not be mapped has no database to open.
            if (instalacao is ConfiguracaoInstalacaoCliente cliente && !MapearCompartilhamento(cliente))
                return 1;

            using var sp = RegistrarServicos(new ServiceCollection(), configuracao, instalacao)
                .BuildServiceProvider();

            // The hardware info runs first: PopularFingerprintInfo then sets PlacaMaeId from the same
            // reading the fingerprint is calculated from.
            var sessao = sp.GetRequiredService<SessaoUsuario>();
            sessao.PopularHardwareInfo(sp.GetRequiredService<IHardwareInfoService>());
            sessao.PopularFingerprintInfo(sp.GetRequiredService<IFingerprintService>());

            sp.GetRequiredService<IDbManager>().EnsureSchemaAsync().GetAwaiter().GetResult();

            // LancarSemLogin skips the licence checks, so every start goes through LancarComLogin,
            // which asks for the login only when the installation needs it.
            Log.Information("[STARTUP] Painel {Versao}.", sessao.VersaoPainel);
            ApplicationHost.LancarComLogin(sp);

            return 0;
        }
        catch (Exception ex)
        {
            Log.Fatal(ex, "[STARTUP] Falha ao iniciar o painel.");
            return 1;
        }
        finally
        {
            Log.CloseAndFlush();
        }
    }

    /// <summary>
    /// config.json ao lado do exe: workstation com mapeamento de rede; %ProgramData%\BririLix\workstation.json
    /// em modo workstation: workstation; senão, servidor.
    /// </summary>
    private static IConfiguracaoInstalacao CriarConfiguracaoInstalacao()
    {
        if (File.Exists(Path.Combine(AppContext.BaseDirectory, "config.json")))
            return new ConfiguracaoInstalacaoCliente();

        var workstation = new ConfiguracaoInstalacaoService();
        return workstation.EhWorkstation ? workstation : new ConfiguracaoInstalacaoServidor();
    }

    /// <summary>
    /// Pede usuário e senha enquanto o compartilhamento exigir credenciais. False quando o usuário
    /// desiste ou o mapeamento falha por outro motivo (a mensagem é exibida).
    /// </summary>
    private static bool MapearCompartilhamento(ConfiguracaoInstalacaoCliente cliente)
    {
        var primeiraTentativa = true;
        while (cliente.ErroExigeCredenciais)
        {
            var janela = new CredenciaisRedeWindow(cliente.ServerHost ?? string.Empty);
            if (!primeiraTentativa)
                janela.ExibirErro(cliente.ErroMapeamento ?? string.Empty);
            primeiraTentativa = false;

            if (janela.ShowDialog() != true)
                return false;

            cliente.TentarMapearComCredenciais(janela.Usuario, janela.Senha);
        }

        if (cliente.ErroMapeamento is null)
            return true;

        Log.Warning("[WORKSTATION] Mapeamento de rede falhou: {Erro}", cliente.ErroMapeamento);
        GDMessageBox.Show(cliente.ErroMapeamento, "BririLix — Configuração Necessária",
            MessageBoxButton.OK, MessageBoxImage.Error);
        return false;
    }

    private static IServiceCollection RegistrarServicos(
        IServiceCollection services, IConfiguration configuracao, IConfiguracaoInstalacao instalacao)
    {
        services.AddLogging(b => b.AddSerilog(dispose: false));

        // Options: the exe path (the root "BririLix" folder is found above it), the coff.dat path that
        // ResolvedorDiretorios derives from it, and the API and downloads addresses from appsettings.json.
        services.Configure<AppCaminhoOptions>(o => o.CaminhoExecutavel = Environment.ProcessPath ?? string.Empty);
        services.AddOptions<DatabaseOptions>().Configure<IResolvedorDiretorios>(
            (o, diretorios) => o.ConnectionString = $"Data Source={diretorios.CaminhoBancoDados}");
        services.Configure<BririLixApiOptions>(configuracao.GetSection("BririLixApi"));

        // One session for the whole run; the version uuid is this build's module id, so a new build
        // counts as an update (DetectarPosAtualizacaoAsync) and shows its release notes once.
        var assembly = typeof(Program).Assembly;
        services.AddSingleton(new SessaoUsuario
        {
            UUId = assembly.ManifestModule.ModuleVersionId.ToString(),
            VersaoPainel = assembly.GetName().Version?.ToString(3) ?? "2.0.0",
        });
        services.AddSingleton(instalacao);

        // Banco local, arquivos e hardware.
        services.AddSingleton<DbManager>();
        services.AddSingleton<IDbConnectionFactory>(sp => sp.GetRequiredService<DbManager>());
        services.AddSingleton<IDbManager>(sp => sp.GetRequiredService<DbManager>());
        services.AddSingleton<IResolvedorDiretorios, ResolvedorDiretorios>();
        services.AddSingleton<IArquivoSistema, ArquivoSistema>();
        services.AddSingleton<ILocalFileService, LocalFileService>();
        services.AddSingleton<IValidacoesMaquinaLocalService, ValidacoesMaquinaLocalService>();
        services.AddSingleton<IMachineInfoCollector, MachineInfoCollector>();
        services.AddSingleton<IHardwareInfoService, HardwareInfoService>();
        services.AddSingleton<IFingerprintService, FingerprintService>();

        // Repositórios.
        services.AddSingleton<IPainelRepository, PainelRepository>();
        services.AddSingleton<IClienteRepository, ClienteRepository>();
        services.AddSingleton<IConexaoRepository, ConexaoRepository>();
        services.AddSingleton<ILicenseRepository, LicenseRepository>();
        services.AddSingleton<IBuddyWinParametrosRepository, BuddyWinParametrosRepository>();

        // API.
        services.AddSingleton<IBririLixApiClient, BririLixApiClient>();
        services.AddSingleton<ILicenseApiClient, LicenseApiClient>();
        services.AddSingleton<ICriptografiaService, CriptografiaService>();

        // Serviços.
        services.AddSingleton<ILicenseService, LicenseService>();
        services.AddSingleton<IValidacaoService, ValidacaoService>();
        services.AddSingleton<ISincronizacaoService, SincronizacaoService>();
        services.AddSingleton<IReleaseNotesLocalService, ReleaseNotesLocalService>();
        services.AddSingleton<IVerificacaoVersaoService, VerificacaoVersaoService>();
        services.AddSingleton<IBuddyWinParametrosService, BuddyWinParametrosService>();
        services.AddSingleton<IConexaoService, ConexaoService>();
        services.AddSingleton<IAtualizacaoService, AtualizacaoService>();
        services.AddSingleton<IEmpresaExternaService, EmpresaExternaService>();
        services.AddSingleton<INavigationService, NavigationService>();

        return services.AddWpfServices();
    }
}
