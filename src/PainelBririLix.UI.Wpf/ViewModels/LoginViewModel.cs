/*
 * Drives the login screen in two modes, credential login and password reset. ModoReset switches
 * between them and also swaps the labels and visibility flags the view binds to. A single Enviar
 * command routes to the reset path or the login path, and it is disabled while an input is blank
 * or a request is running. Login validates the user through IValidacaoService, then checks the
 * installation serial or asks for one through SolicitarSerial, rejects blocked clients or
 * contracts, registers the workstation in the shared SessaoUsuario and raises LoginConcluido.
 * Connection failures show a dialog through SolicitarDialogo and end the process.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using PainelBririLix.Application.Interfaces;
using PainelBririLix.Application.Services;
using PainelBririLix.Application.Session;
using PainelBririLix.Domain.Entities;
using PainelBririLix.UI.Wpf.Infrastructure;
using System;
using System.Linq;
using System.Threading.Tasks;

namespace PainelBririLix.UI.Wpf.ViewModels;

public sealed partial class LoginViewModel : ObservableObject
{
    /// <summary>
    /// Searched for case-insensitively inside a failed login message to tell an unreachable server
    /// from bad credentials; it is also the opening text of the dialog TratarErroConexao shows.
    /// </summary>
    private const string PrefixoErroConexao = "Servidor de autenticação não encontrado";

    public bool LembrarSenhaVisivel => !ModoReset;

    /// <summary>
    /// In reset mode the two inputs are reused: the first box takes the CNPJ or CPF and the second
    /// takes the e-mail, shown as plain text.
    /// </summary>
    public string EmailLabel => ModoReset ? "CNPJ\\CPF" : "E-mail";
    public string SenhaLabel => ModoReset ? "E-mail" : "Senha";
    public bool SenhaEhTextoPlano => ModoReset;
    public bool LinkEsqueciVisivel => !ModoReset;

    private readonly IValidacaoService _validacoes;
    private readonly ILicenseService _licenseService;
    private readonly SessaoUsuario _sessao;

    /// <summary>
    /// Email, Senha and Carregando each notify EnviarCommand, so CanEnviar is re-read whenever one
    /// of them changes.
    /// </summary>
    [ObservableProperty]
    [NotifyCanExecuteChangedFor(nameof(EnviarCommand))]
    private string _email = string.Empty;

    [ObservableProperty]
    [NotifyCanExecuteChangedFor(nameof(EnviarCommand))]
    private string _senha = string.Empty;

    [ObservableProperty]
    [NotifyCanExecuteChangedFor(nameof(EnviarCommand))]
    private bool _carregando;

    [ObservableProperty]
    private bool _modoReset;

    [ObservableProperty]
    private bool _erroVisivel;

    [ObservableProperty]
    private string _erroMensagem = string.Empty;

    [ObservableProperty]
    private bool _lembrarSenha;

    [ObservableProperty]
    private bool _senhaVisivel;

    public string TituloPagina => ModoReset ? "Recuperação de senha" : "Login";
    public string BotaoEnviarLabel => ModoReset ? "Enviar" : "Entrar";
    /// <summary>
    /// Because Carregando is part of the condition, the command disables itself for the whole run
    /// of EnviarAsync and blocks a second submit while one is pending; Email "a@b" with Senha " "
    /// stays disabled.
    /// </summary>
    public bool CanEnviar => !string.IsNullOrWhiteSpace(Email)
                          && !string.IsNullOrWhiteSpace(Senha)
                          && !Carregando;

    public event EventHandler? LoginConcluido;
    public event EventHandler<DialogRequest>? SolicitarDialogo;

    /// <summary>
    /// Evento disparado quando é necessário informar o serial manualmente.
    /// Retorna o serial digitado, ou null/vazio se cancelado.
    /// </summary>
    public event Func<string>? SolicitarSerial;

    public LoginViewModel(
        IValidacaoService validacoes,
        ILicenseService licenseService,
        SessaoUsuario sessao)
    {
        _validacoes = validacoes;
        _licenseService = licenseService;
        _sessao = sessao;
    }

    /// <summary>
    /// Fills both fields from stored credentials and ticks LembrarSenha; when nothing is stored,
    /// the fields are left as they are.
    /// </summary>
    public async Task CarregarCredenciaisSalvasAsync()
    {
        var credenciais = await _validacoes.CarregarCredenciaisLembrarAsync();
        if (credenciais is null) return;

        Email = credenciais.Value.login ?? string.Empty;
        Senha = credenciais.Value.senha ?? string.Empty;
        LembrarSenha = true;
    }

    [RelayCommand(CanExecute = nameof(CanEnviar))]
    private async Task EnviarAsync()
    {
        // The previous error is hidden first, so each attempt shows only its own outcome.
        Carregando = true;
        ErroVisivel = false;

        try
        {
            if (ModoReset)
                await ExecutarResetSenhaAsync();
            else
                await ExecutarLoginAsync();
        }
        catch (OperationCanceledException)
        {
            // A cancelled request is treated as an unreachable server, which ends the application;
            // other exception types are not caught here.
            TratarErroConexao();
        }
        finally
        {
            // Runs on every exit path, including the early returns after a cancelled serial
            // prompt, so the command is enabled again.
            Carregando = false;
        }
    }

    private async Task ExecutarResetSenhaAsync()
    {
        // Strips mask punctuation from the CNPJ or CPF, so 123.456.789-09 becomes 12345678909.
        var cnpjCpf = Email.Replace(".", "").Replace("-", "").Replace("/", "");
        var email = Senha;

        var result = await _validacoes.ResetarSenhaAsync(email, cnpjCpf);

        if (result.Sucesso)
        {
            // On success the screen returns to login mode with empty fields, and the server's
            // text, when present, replaces the default message.
            ModoReset = false;
            Email = string.Empty;
            Senha = string.Empty;
            SolicitarDialogo?.Invoke(this, new DialogRequest(
                "Sucesso",
                string.IsNullOrWhiteSpace(result.Dados) ? "E-mail enviado com sucesso." : result.Dados,
                IconeDialogo.Informacao));
        }
        else
        {
            ErroMensagem = string.IsNullOrWhiteSpace(result.Mensagem)
                ? "Falha ao resetar senha."
                : result.Mensagem;
            ErroVisivel = true;
        }
    }

    private async Task ExecutarLoginAsync()
    {
        var resultado = await _validacoes.ValidaUsuarioApiAsync(Email, Senha);

        if (!resultado.Sucesso)
        {
            if (resultado.Mensagem.Contains(PrefixoErroConexao, StringComparison.OrdinalIgnoreCase))
                TratarErroConexao();
            else
            {
                ErroMensagem = string.IsNullOrWhiteSpace(resultado.Mensagem)
                    ? "Credenciais inválidas."
                    : resultado.Mensagem;
                ErroVisivel = true;
            }
            return;
        }

        // ── BLOCO 1: Validar serial da instalação ────────────────────────────

        var cnpj = _sessao.Cliente?.CnpjCliente ?? string.Empty;
        // A non-empty stored serial is tried first; the user is prompted only when there is none
        // or it fails activation.
        var serialServidor = await _validacoes.ObterSerialServidorAsync();

        // The activation request identifies the machine by the hardware IDs held in the session
        // plus its network name.
        var hardware = new HardwareData(
            _sessao.PlacaMaeId, _sessao.BiosSerial,
            _sessao.SystemUuid, _sessao.SistemaOperacional,
            Environment.MachineName);

        if (!string.IsNullOrWhiteSpace(serialServidor))
        {
            // Tenta ativar o serial já salvo
            var ativacao = await _validacoes.ValidarEAtivarSerialServidorAsync(
                serialServidor, cnpj, hardware);

            if (!ativacao.Sucesso)
            {
                // Serial salvo não foi validado
                // → solicita novo serial
                Carregando = false;
                // Loading is switched off before the prompt so the view is not busy while it
                // waits. No handler or a blank answer ends the login without an error message, and
                // EnviarAsync's finally still resets Carregando.
                var serialInvalido = SolicitarSerial?.Invoke() ?? string.Empty;
                if (string.IsNullOrWhiteSpace(serialInvalido)) return;

                Carregando = true;
                var resultadoInvalido = await _validacoes.ValidarEAtivarSerialServidorAsync(
                    serialInvalido, cnpj, hardware);

                if (!resultadoInvalido.Sucesso)
                {
                    ErroMensagem = resultadoInvalido.Mensagem;
                    ErroVisivel = true;
                    return;
                }

                // Only a serial entered and activated here is saved against the session
                // fingerprint; a stored serial that activates is not saved again.
                await _validacoes.SalvarSerialInstalacaoAsync(
                    _sessao.Fingerprint, serialInvalido);
            }
        }
        else
        {
            // Nenhum serial salvo para esta instalação
            // Solicita serial ao usuário
            Carregando = false;
            var serialDigitado = SolicitarSerial?.Invoke() ?? string.Empty;
            if (string.IsNullOrWhiteSpace(serialDigitado)) return;

            Carregando = true;
            var resultadoSerial = await _validacoes.ValidarEAtivarSerialServidorAsync(
                serialDigitado, cnpj, hardware);

            if (!resultadoSerial.Sucesso)
            {
                ErroMensagem = resultadoSerial.Mensagem;
                ErroVisivel = true;
                return;
            }

            // Salva serial validado vinculado ao fingerprint
            await _validacoes.SalvarSerialInstalacaoAsync(
                _sessao.Fingerprint, serialDigitado);
        }

        // ── BLOCO 2: Status do contrato ───────────────────────────────────────
        // Só chega aqui com o serial validado.
        var situacao = _sessao.Cliente?.SituacaoCliente ?? string.Empty;

        // A missing Cliente or SituacaoCliente gives an empty string, which matches neither status
        // and passes both checks.
        if (situacao.Equals("BLOQUEADO", StringComparison.OrdinalIgnoreCase))
        {
            ErroMensagem = "Cliente bloqueado. Entre em contato com o suporte BririLix.";
            ErroVisivel = true;
            return;
        }

        if (situacao.Equals("ATIVO", StringComparison.OrdinalIgnoreCase))
        {
            // Cliente cannot be null here, because a null Cliente gives an empty situacao, which
            // never equals ATIVO.
            var algumBloqueado = _sessao.Cliente!.ProdutosContratados
                .Any(p => p.SituacaoContrato.Equals("BLOQUEADO",
                           StringComparison.OrdinalIgnoreCase));

            if (algumBloqueado)
            {
                ErroMensagem = "Contrato bloqueado. Entre em contato com o suporte BririLix.";
                ErroVisivel = true;
                return;
            }
        }

        // The workstation is registered under this machine's name with the role "servidor", and
        // its ID is then read back into the shared session.
        await _validacoes.RegistrarWorkstationAsync(Environment.MachineName, "servidor");
        var idWorkstation = await _validacoes.ObterIdWorkstationAsync();
        _sessao.WorkstationId = idWorkstation;

        // Credentials are remembered or cleared only after every check has passed. A failed login
        // leaves earlier saved credentials as they were: the login's sync keeps them.
        if (LembrarSenha)
            await _validacoes.SalvarCredenciaisLembrarAsync(Email, Senha);
        else
            await _validacoes.LimparCredenciaisLembrarAsync();

        // Raised only after every check has passed and the session holds the workstation ID.
        LoginConcluido?.Invoke(this, EventArgs.Empty);
    }

    [RelayCommand]
    private void AlternarParaResetSenha()
    {
        // Both fields are cleared because their meaning changes in reset mode.
        ModoReset = true;
        Email = string.Empty;
        Senha = string.Empty;
        ErroVisivel = false;
    }

    // ── Trata erro de conexão ────────────────────────────────────────────────

    private void TratarErroConexao()
    {
        SolicitarDialogo?.Invoke(this, new DialogRequest(
            "Erro de Conexão",
            "Servidor de autenticação não encontrado. " +
            "Verifique sua conexão com a internet ou entre em contato com o suporte BririLix.",
            IconeDialogo.Erro));

        // Exit code 0 ends the process as soon as the dialog handler returns, so the message is
        // seen only if the subscriber shows it before returning.
        Environment.Exit(0);
    }

    partial void OnModoResetChanged(bool value)
    {
        // These computed properties have no backing field, so they are raised by hand whenever
        // ModoReset changes; any new property that depends on the mode needs its own line here.
        OnPropertyChanged(nameof(EmailLabel));
        OnPropertyChanged(nameof(SenhaLabel));
        OnPropertyChanged(nameof(SenhaEhTextoPlano));
        OnPropertyChanged(nameof(LinkEsqueciVisivel));
        OnPropertyChanged(nameof(TituloPagina));
        OnPropertyChanged(nameof(BotaoEnviarLabel));
        OnPropertyChanged(nameof(LembrarSenhaVisivel));
    }
}
