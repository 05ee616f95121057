/*
 * Starts the WPF application from a DI container and decides, from local data and license results,
 * whether the user sees login, a serial reactivation loop, a waiting-for-release window or the
 * main panel. Lancar builds the Application, opens one DI scope and runs either
 * ExecutarStartupAsync or a direct panel opening inside the Startup handler. The license result
 * from ExecutarStartupAsync leads to login, reactivation or ProsseguirStartupAsync, which runs the
 * daily sync and then ExecutarFluxoWorkstationAsync to register and check the machine. Successful
 * paths end in AbrirPainelWindowAsync behind a splash window, and failure paths mostly end in
 * app.Shutdown(1).
 */
using Microsoft.Extensions.DependencyInjection;
using PainelBririLix.Application.Interfaces;
using PainelBririLix.Application.Licensing;
using PainelBririLix.Application.Services;
using PainelBririLix.Application.Session;
using PainelBririLix.Domain.Enums;
using PainelBririLix.Domain.Interfaces;
using PainelBririLix.UI.Wpf.ViewModels;
using PainelBririLix.UI.Wpf.Views;
using Serilog;
using System.Windows;

namespace PainelBririLix.UI.Wpf.Infrastructure;

using Application = System.Windows.Application;

/// <summary>
/// Ponto de entrada WPF via DI — o container montado em <see cref="Program"/>.
/// O <see cref="Application"/> roda na thread STA principal do processo.
/// </summary>
public static class ApplicationHost
{
    /// <summary>Login obrigatório — para workstations (servidor e nova máquina).</summary>
    public static void LancarComLogin(IServiceProvider sp) => Lancar(sp, verificarAutenticacao: true);

    /// <summary>Sem login — apenas para Servidor já autenticado nesta máquina.</summary>
    public static void LancarSemLogin(IServiceProvider sp) => Lancar(sp, verificarAutenticacao: false);

    /// <summary>
    /// Blocks inside app.Run until some path calls Shutdown. The scope created here supplies every
    /// service and window used during startup.
    /// </summary>
    private static void Lancar(IServiceProvider sp, bool verificarAutenticacao)
    {
        // With explicit shutdown, closing the login, splash or waiting window never ends the
        // process by itself. That is why each exit path calls app.Shutdown and why the login and
        // waiting windows attach Closed handlers that do.
        var app = new Application
        {
            ShutdownMode = ShutdownMode.OnExplicitShutdown
        };

        // Set before the Startup handler constructs any window.
        DevExpress.Xpf.Core.ApplicationThemeHelper.ApplicationThemeName = "Office2019Colorful";

        // Resolução de Dispatcher, NavigationService e janelas segue o mesmo scope
        // ativo dentro do Application.Startup.
        var scope = sp.CreateScope();

        // The finally block disposes the scope even if Run throws.
        try
        {
            // The handler is async void, so every exception is caught inside it. Otherwise it
            // would escape onto the dispatcher instead of showing the error box.
            app.Startup += async (_, _) =>
            {
                try
                {
                    // Without verification, the license and first-access checks are skipped and
                    // the panel opens straight behind a splash already at 50%.
                    if (verificarAutenticacao)
                        await ExecutarStartupAsync(scope.ServiceProvider, app);
                    else
                    {
                        var splash = new SplashCarrosselWindow();
                        splash.Show();
                        splash.AtualizarProgresso(50, "Carregando painel…");
                        // No login window exists on this path, so null is passed as loginView.
                        await AbrirPainelWindowAsync(scope.ServiceProvider, null, app, splash);
                    }
                }
                catch (Exception ex)
                {
                    // Any failure in either startup branch lands here and ends the process with
                    // exit code 1.
                    GDMessageBox.Show(
                        $"Erro crítico na inicialização:\n\n{ex.Message}",
                        "BririLix — Erro",
                        MessageBoxButton.OK,
                        MessageBoxImage.Error);
                    app.Shutdown(1);
                }
            };

            // Startup is raised from inside Run, so the handler must already be attached at this
            // point.
            app.Run();
        }
        finally
        {
            // Runs only after Run returns, so services resolved from this scope live for the whole
            // application lifetime.
            scope.Dispose();
        }
    }

    /// <summary>
    /// Sequência de inicialização:
    /// 1. Sem CNPJ → LoginViewModel (obrigatório).
    /// 2. Com CNPJ → licença via API (assíncrono) → fluxo.
    ///    Bloqueio: nova máquina bloqueada → AguardandoLiberacaoWindow(eraNova: true).
    ///              Sistema bloqueado   → SerialInstalacaoWindow (pode reativar).
    /// </summary>
    private static async Task ExecutarStartupAsync(IServiceProvider sp, Application app)
    {
        // All three services come from the scope provider passed in by Lancar.
        var validacao = sp.GetRequiredService<IValidacaoService>();
        var sessao = sp.GetRequiredService<SessaoUsuario>();
        var config = sp.GetRequiredService<IConfiguracaoInstalacao>();

        Log.Debug("[STARTUP] Modo={Modo}", config.EhWorkstation ? "Workstation" : "Servidor");

        // True means no stored client data, i.e. first access. A workstation cannot log in on its
        // own, because it depends on the server having done the first login.
        if (await validacao.ValidaPrimeiroAcessoAsync())
        {
            if (config.EhWorkstation)
            {
                // Workstation sem dados de cliente locais — servidor não foi inicializado.
                Log.Warning("[WORKSTATION] Banco do servidor sem dados de cliente — servidor não inicializado.");
                GDMessageBox.Show(
                    "O banco de dados do servidor não está inicializado.\n\n" +
                    "Execute o login no computador servidor antes de iniciar uma workstation.",
                    "BririLix — Configuração Necessária",
                    MessageBoxButton.OK, MessageBoxImage.Warning);
                // Shuts down after the modal warning. The return below stops the rest of the
                // sequence from running.
                app.Shutdown(1);
            }
            else
            {
                MostrarLogin(sp, app);
            }
            return;
        }

        Log.Debug("[STARTUP] CNPJ presente — seguindo fluxo de sessão persistida.");

        // The installation type is what the license API validates against.
        var tipoInstalacao = config.EhWorkstation
            ? TipoInstalacao.Workstation
            : TipoInstalacao.Servidor;

        var licenseService = sp.GetRequiredService<ILicenseService>();
        var licenseResult = await licenseService.ValidarLicencaInstalacaoAsync(tipoInstalacao);

        // On Bloquear only the server gets a reactivation loop; a workstation just sees the
        // message. Both fall through to Shutdown(1) unless the server was reactivated.
        if (licenseResult.Resultado == TipoResultadoLicenca.Bloquear)
        {
            Log.Warning("[LICENSE] Acesso bloqueado: {Mensagem}", licenseResult.Mensagem);

            if (!config.EhWorkstation)
            {
                var reativado = await TentarReativarComNovoSerialAsync(validacao, sessao, licenseResult.Mensagem);
                if (reativado)
                {
                    Log.Information("[SERVIDOR] Reativação com novo serial concluída — continuando startup.");
                    await ProsseguirStartupAsync(sp, sessao, validacao, config, app);
                    return;
                }
            }
            else
            {
                GDMessageBox.Show(
                    licenseResult.Mensagem, "BririLix — Licença",
                    MessageBoxButton.OK, MessageBoxImage.Error);
            }

            app.Shutdown(1);
            return;
        }

        // Here eraNova is false, unlike the Reativar path below, which passes true for a newly
        // detected machine.
        if (licenseResult.Resultado == TipoResultadoLicenca.AguardarLiberacao)
        {
            Log.Warning("[LICENSE] Aguardando liberação da workstation.");
            MostrarAguardandoLiberacao(eraNova: false, app);
            return;
        }

        // A workstation repeats the first-access check and falls through to the normal flow only
        // on Abrir. The server goes back to login instead.
        if (licenseResult.Resultado == TipoResultadoLicenca.Reativar)
        {
            Log.Warning("[LICENSE] Reativação necessária: {Mensagem}", licenseResult.Mensagem);

            if (config.EhWorkstation)
            {
                // Both string arguments are passed as empty strings.
                var primeiroAcesso = await licenseService.ValidarPrimeiroAcessoAsync(
                    TipoInstalacao.Workstation, string.Empty, string.Empty);

                if (primeiroAcesso.Resultado == TipoResultadoLicenca.AguardarLiberacao)
                {
                    // Nova máquina detectada na fase de reativação — aguarda liberação.
                    MostrarAguardandoLiberacao(eraNova: true, app);
                    return;
                }

                // Any result other than Abrir or AguardarLiberacao, for example Bloquear, ends the
                // app after the warning.
                if (primeiroAcesso.Resultado != TipoResultadoLicenca.Abrir)
                {
                    GDMessageBox.Show(
                        primeiroAcesso.Mensagem, "BririLix — Licença",
                        MessageBoxButton.OK, MessageBoxImage.Warning);
                    app.Shutdown(1);
                    return;
                }
            }
            else
            {
                MostrarLogin(sp, app);
                return;
            }
        }

        // Reached for any license result not handled above, and for a workstation whose Reativar
        // check returned Abrir.
        await ProsseguirStartupAsync(sp, sessao, validacao, config, app);
    }

    /// <summary>
    /// Shows the login as MainWindow. When login completes, a splash opens at 80% and the panel
    /// replaces the login.
    /// </summary>
    private static void MostrarLogin(IServiceProvider sp, Application app)
    {
        var vm = sp.GetRequiredService<LoginViewModel>();
        var loginView = new LoginView(vm);

        vm.LoginConcluido += async (_, _) =>
        {
            var splash = new SplashCarrosselWindow();
            splash.Show();
            splash.AtualizarProgresso(80, "Carregando painel…");
            await AbrirPainelWindowAsync(sp, loginView, app, splash);
        };

        // The login closes the app only while it is still MainWindow. AbrirPainelWindowAsync moves
        // MainWindow to the panel before closing the login, so that close does not shut down,
        // while a user closing the login does.
        loginView.Closed += (_, _) =>
        {
            if (Application.Current?.MainWindow == loginView)
                app.Shutdown();
        };

        Application.Current.MainWindow = loginView;
        loginView.Show();
    }

    /// <summary>
    /// Fluxo de inicialização para máquinas Workstation com CNPJ salvo localmente.
    /// Não abre loginView — a validação de sistema já foi feita anteriormente.
    /// Identificação/criação da máquina acontece aqui, e serial é atualizado via API.
    /// </summary>
    private static async Task ExecutarFluxoWorkstationAsync(
        IServiceProvider sp,
        SessaoUsuario sessao,
        IValidacaoService validacao,
        Window? loginView,
        Application app,
        SplashCarrosselWindow splash)
    {
        // Despite the method name, this handles both modes. The server branch runs first and
        // returns.
        var config = sp.GetRequiredService<IConfiguracaoInstalacao>();

        if (!config.EhWorkstation)
        {
            splash.AtualizarProgresso(10, "Verificando serial do servidor…");
            // An empty CNPJ is used when the session has no client loaded.
            var cnpj = sessao.Cliente?.CnpjCliente ?? string.Empty;
            var serialArquivo = await validacao.ObterSerialServidorAsync();
            var hardware = new PainelBririLix.Domain.Entities.HardwareData(
                sessao.PlacaMaeId, sessao.BiosSerial, sessao.SystemUuid,
                sessao.SistemaOperacional, Environment.MachineName);

            var resultado = await validacao.ValidarEAtivarSerialServidorAsync(serialArquivo, cnpj, hardware);
            if (!resultado.Sucesso)
            {
                Log.Warning("[SERVIDOR] Serial inválido — {Mensagem}.", resultado.Mensagem);
                // Topmost is dropped so the message boxes and serial window can appear above the
                // splash, then restored.
                splash.Topmost = false;
                var reativado = await TentarReativarComNovoSerialAsync(validacao, sessao, resultado.Mensagem);
                splash.Topmost = true;
                // A declined or failed reactivation closes the splash and exits with code 1.
                if (!reativado) { splash.Close(); app.Shutdown(1); return; }
                Log.Information("[SERVIDOR] Reativação com novo serial concluída na validação de serial.");
            }
            Log.Debug("[SERVIDOR] Serial validado com sucesso.");

            var workstationIdLocal = await validacao.ObterIdWorkstationAsync();
            // An id of 0 means no local workstation record. The server registers itself with the
            // label "servidor" and then re-reads the id it was given.
            if (workstationIdLocal == 0)
            {
                await validacao.RegistrarWorkstationAsync(Environment.MachineName, "servidor");
                workstationIdLocal = await validacao.ObterIdWorkstationAsync();
                Log.Information("[SERVIDOR] Workstation de servidor criada via sessão persistida — id={Id}", workstationIdLocal);
            }

            sessao.WorkstationId = workstationIdLocal;
            Log.Debug("[SERVIDOR] WorkstationId={Id}", workstationIdLocal);

            // Runs only after the id is known, since the version is stored per workstation.
            await DetectarPosAtualizacaoAsync(validacao, sessao, workstationIdLocal, "SERVIDOR");

            splash.AtualizarProgresso(90, "Carregando painel…");
            // loginView is null on this path because it comes from ProsseguirStartupAsync.
            await AbrirPainelWindowAsync(sp, loginView, app, splash);
            return;
        }

        splash.AtualizarProgresso(10, "Verificando workstation…");

        var workstationId = await validacao.ObterIdWorkstationAsync();
        var eraNova = workstationId == 0; // lido antes do registro, que troca o id
        string? serialObtido = null;
        Log.Debug("[WORKSTATION] Id local={Id}.", workstationId);

        splash.AtualizarProgresso(20, "Verificando servidor na API…");
        var resultadoApi = await validacao.ValidarServidorNaApiAsync();
        // The serial is kept only if the call succeeded and returned non-blank data. It is written
        // to the workstation after access is approved.
        if (resultadoApi.Sucesso && !string.IsNullOrWhiteSpace(resultadoApi.Dados))
        {
            serialObtido = resultadoApi.Dados;
            Log.Debug("[WORKSTATION] Serial obtido da API — será reutilizado.");
        }

        // The label is looked up only for an existing id; id 0 yields null and forces the prompt.
        var rotulo = workstationId > 0
            ? await validacao.ObterRotuloWorkstationAsync(workstationId)
            : null;

        // Example: id 5 with a blank label prompts and updates the label on record 5. Id 0
        // prompts, registers a new record and re-reads the id.
        if (workstationId == 0 || string.IsNullOrWhiteSpace(rotulo))
        {
            Log.Debug("[WORKSTATION] Rótulo ausente (id={Id}) — solicitando identificação ao usuário.", workstationId);
            splash.Topmost = false;   // permite que a janela de identificação apareça à frente
            var nomeWorkstation = PedirNomeWorkstation();
            splash.Topmost = true;

            splash.AtualizarProgresso(40, "Registrando workstation…");
            if (workstationId == 0)
            {
                await validacao.RegistrarWorkstationAsync(nomeWorkstation, "workstation");
                workstationId = await validacao.ObterIdWorkstationAsync();
                Log.Information("[WORKSTATION] Registrada localmente — id={Id}, rótulo={Rotulo}.", workstationId, nomeWorkstation);
            }
            else
            {
                await validacao.AtualizarRotuloWorkstationAsync(workstationId, nomeWorkstation);
                Log.Information("[WORKSTATION] Rótulo definido — id={Id}, rótulo={Rotulo}.", workstationId, nomeWorkstation);
            }
        }

        sessao.WorkstationId = workstationId;

        await DetectarPosAtualizacaoAsync(validacao, sessao, workstationId, "WORKSTATION");

        splash.AtualizarProgresso(50, "Verificando permissões…");
        // When access is denied, the splash and any login close and the waiting window becomes
        // MainWindow; closing it ends the app. eraNova tells that window whether the machine was
        // registered during this run.
        var acessoPermitido = await validacao.AcessoPermitidoAsync(workstationId);
        if (!acessoPermitido)
        {
            Log.Warning("[WORKSTATION] Acesso não liberado — id={Id}.", workstationId);
            splash.Close();
            loginView?.Close();
            MostrarAguardandoLiberacao(eraNova, app);
            return;
        }

        Log.Information("[WORKSTATION] Acesso aprovado — id={Id}.", workstationId);

        splash.AtualizarProgresso(70, "Atualizando serial…");
        // The serial is written only after access is approved.
        if (serialObtido is not null)
        {
            Log.Debug("[WORKSTATION] Reutilizando serial existente da API.");
            await validacao.AtualizarSerialWorkstationAsync(workstationId, serialObtido);
        }
        else
        {
            Log.Debug("[WORKSTATION] Máquina já registrada e ativa — serial não disponível via API.");
        }

        splash.AtualizarProgresso(90, "Carregando painel…");
        await AbrirPainelWindowAsync(sp, loginView, app, splash);
    }

    /// <summary>
    /// Exibe <see cref="SerialInstalacaoWindow"/> para reativação e tenta ativar o novo serial.
    /// Retorna true se o serial foi aceito e a instalação está ativa; false se o usuário
    /// cancelou ou se todas as tentativas falharam.
    /// </summary>
    private static async Task<bool> TentarReativarComNovoSerialAsync(
        IValidacaoService validacao, SessaoUsuario sessao, string mensagemErro)
    {
        // CNPJ and hardware data are built once, outside the loop, so every attempt sends the same
        // values.
        var cnpj = sessao.Cliente?.CnpjCliente ?? string.Empty;
        var hardware = new PainelBririLix.Domain.Entities.HardwareData(
            sessao.PlacaMaeId, sessao.BiosSerial, sessao.SystemUuid,
            sessao.SistemaOperacional, Environment.MachineName);

        // Loops until activation succeeds, the user answers No, or the serial dialog is cancelled.
        // Example: a wrong serial shows the error, asks again, then a correct serial is saved and
        // true is returned.
        while (true)
        {
            var confirmacao = GDMessageBox.Show(
                mensagemErro + "\n\nDeseja informar um novo serial de instalação?",
                "BririLix — Licença",
                MessageBoxButton.YesNo, MessageBoxImage.Warning);

            if (confirmacao != MessageBoxResult.Yes) return false;

            var janela = new SerialInstalacaoWindow();
            // ShowDialog returns a nullable bool. Anything but true, or a blank serial, counts as
            // cancelling.
            if (janela.ShowDialog() != true || string.IsNullOrWhiteSpace(janela.Serial))
                return false;

            var resultado = await validacao.ValidarEAtivarSerialServidorAsync(
                janela.Serial, cnpj, hardware);

            if (resultado.Sucesso)
            {
                Log.Information("[REATIVACAO] Novo serial ativado com sucesso.");
                // The serial is saved under the session fingerprint only after activation
                // succeeded.
                await validacao.SalvarSerialInstalacaoAsync(sessao.Fingerprint, janela.Serial);
                return true;
            }

            GDMessageBox.Show(resultado.Mensagem, "BririLix — Licença",
                MessageBoxButton.OK, MessageBoxImage.Error);
        }
    }

    /// <summary>
    /// Etapa comum de startup que ocorre após identificação da máquina:
    /// sincronização diária de tabelas auxiliares (se necessário) e identificação/verificação
    /// da workstation.
    /// </summary>
    private static async Task ProsseguirStartupAsync(
        IServiceProvider sp,
        SessaoUsuario sessao,
        IValidacaoService validacao,
        IConfiguracaoInstalacao config,
        Application app)
    {
        // The splash created here is passed on to ExecutarFluxoWorkstationAsync, which either
        // concludes it with the panel or closes it.
        var splash = new SplashCarrosselWindow();
        splash.Show();

        if (await validacao.SincronizacaoDiariaNecessariaAsync())
        {
            Log.Debug("[STARTUP] Sincronização diária necessária — iniciando.");
            splash.AtualizarProgresso(15, "Sincronizando dados com o servidor…");

            var sync = await validacao.SincronizarDiariamenteAsync();
            // A failed sync ends a workstation with code 1 but sends the server back to login; the
            // splash is closed first in both cases.
            if (!sync.Sucesso)
            {
                Log.Warning("[STARTUP] Sincronização falhou ({Mensagem}).", sync.Mensagem);
                splash.Close();

                if (config.EhWorkstation)
                {
                    GDMessageBox.Show(
                        $"Falha na sincronização com o servidor:\n\n{sync.Mensagem}\n\nVerifique a conexão com a internet e tente novamente.",
                        "BririLix — Falha de Sincronização",
                        MessageBoxButton.OK, MessageBoxImage.Warning);
                    app.Shutdown(1);
                }
                else
                {
                    MostrarLogin(sp, app);
                }
                return;
            }

            Log.Information("[STARTUP] Sincronização diária concluída.");
            splash.AtualizarProgresso(30, "Sincronização concluída.");
        }

        // Null because no login window is shown on this path.
        await ExecutarFluxoWorkstationAsync(sp, sessao, validacao, loginView: null, app, splash);
    }

    /// <summary>
    /// Verifica se o app foi atualizado desde o último startup e registra o evento.
    /// </summary>
    private static async Task DetectarPosAtualizacaoAsync(
        IValidacaoService validacao,
        SessaoUsuario sessao,
        int workstationId,
        string contexto)
    {
        // Id 0 means there is no workstation record to compare against.
        if (workstationId == 0) return;

        var uuidArmazenado = await validacao.ObterVersaoUuidWorkstationAsync(workstationId);

        // The comparison ignores case. An equal UUId means this build is already recorded and
        // nothing is written.
        if (string.Equals(uuidArmazenado, sessao.UUId, StringComparison.OrdinalIgnoreCase))
            return;

        // A blank stored value marks the first registration, and that flag is passed to the store.
        var primeiroRegistro = string.IsNullOrWhiteSpace(uuidArmazenado);

        await validacao.AtualizarVersaoWorkstationAsync(workstationId, sessao.UUId, sessao.VersaoPainel, primeiroRegistro);

        if (primeiroRegistro)
            Log.Information("[{Contexto}] Versão inicial registrada — versão={Versao}", contexto, sessao.VersaoPainel);
        else
            Log.Information("[{Contexto}] Atualização detectada — versão={Versao} uuid={Uuid}",
                contexto, sessao.VersaoPainel, sessao.UUId[..8]);
    }

    /// <summary>
    /// Retorna o nome digitado em <see cref="IdentificacaoWorkstationWindow"/>.
    /// </summary>
    private static string PedirNomeWorkstation()
    {
        // The dialog result is not checked; whatever NomeWorkstation holds once the dialog closes
        // is returned.
        var janela = new IdentificacaoWorkstationWindow();
        janela.ShowDialog();
        return janela.NomeWorkstation;
    }

    /// <summary>
    /// Exibe <see cref="AguardandoLiberacaoWindow"/> e encerra o app quando o usuário fecha a janela.
    /// </summary>
    private static void MostrarAguardandoLiberacao(bool eraNova, Application app)
    {
        // Closing this window ends the app with the default exit code.
        var janela = new AguardandoLiberacaoWindow(eraNova);
        janela.Closed += (_, _) => app.Shutdown();
        janela.Show();
        Application.Current.MainWindow = janela;
    }

    /// <summary>
    /// The order matters here. The panel becomes MainWindow before the login closes, so the login's
    /// Closed handler does not shut down; the panel is shown only after the splash finishes.
    /// </summary>
    private static async Task AbrirPainelWindowAsync(
        IServiceProvider sp, Window? loginView, Application app, SplashCarrosselWindow splash)
    {
        var painel = CriarPainelWindow(sp, app);
        Application.Current.MainWindow = painel;
        loginView?.Close();

        await splash.ConcluirAsync();

        painel.Show();
        painel.LiberarExibicao();
    }

    private static PainelPrincipalView CriarPainelWindow(IServiceProvider sp, Application app)
    {
        // Resolved from the provider passed in, which is the startup scope's provider.
        return sp.GetRequiredService<PainelPrincipalView>();
    }
}
