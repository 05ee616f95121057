using System;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using DevExpress.Xpf.Editors;
using PainelBririLix.Application.Common;
using PainelBririLix.Application.Services;
using PainelBririLix.Application.Session;

namespace PainelBririLix.UI.Wpf.Views;

/// <summary>
/// Window de entrada — autenticação ou reset de senha.
/// Como: Dois modos na mesma janela controlados por _modoReset.
///       Chama a API via IValidacaoService.
///       Ao ter sucesso dispara LoginConcluido.
/// </summary>
public partial class LoginWindow : Window
{
    private readonly IValidacaoService   _validacaoService;
    private readonly SessaoUsuario       _sessao;
    private bool                         _modoReset = false;

    public event EventHandler? LoginConcluido;

    public LoginWindow(IValidacaoService validacaoService, SessaoUsuario sessao)
    {
        InitializeComponent();
        _validacaoService = validacaoService;
        _sessao           = sessao;
    }

    // -------------------------------------------------------------------------
    // Habilita botão Enviar quando ambos os campos estão preenchidos
    // -------------------------------------------------------------------------
    private void AtualizarBotaoEnviar()
    {
        string email = EmailTextEdit.Text?.Trim() ?? string.Empty;
        // O campo de senha muda conforme o modo
        string senha = _modoReset
            ? SenhaResetTextEdit.Text ?? string.Empty
            : SenhaTextEdit.Password ?? string.Empty;            //PasswordBoxEdit usa Password, não Text
         
        // Email is trimmed but the password is not, so a password of only spaces still leaves the
        // button disabled.
        EnviarButton.IsEnabled = !string.IsNullOrWhiteSpace(email)
                              && !string.IsNullOrWhiteSpace(senha);
    }

    private void Campo_EditValueChanged(object sender, EditValueChangedEventArgs e)
        => AtualizarBotaoEnviar();


    // -------------------------------------------------------------------------
    // Enter = clicar Enviar
    // -------------------------------------------------------------------------
    protected override void OnPreviewKeyDown(KeyEventArgs e)
    {
        base.OnPreviewKeyDown(e);
        // Checking IsEnabled here keeps Enter from starting a second send while one is running,
        // because EnviarAsync disables the button first.
        if (e.Key == Key.Enter && EnviarButton.IsEnabled)
        {
            e.Handled = true;
            // The task is discarded; EnviarAsync shows any exception from the service itself.
            _ = EnviarAsync();
        }
    }

    private async void EnviarButton_Click(object sender, RoutedEventArgs e)
    => await EnviarAsync();


    // -------------------------------------------------------------------------
    // Despacha para login ou reset
    // -------------------------------------------------------------------------
    private async Task EnviarAsync()
    {
        // Disabling before the first await blocks double clicks and repeated Enter presses for the
        // whole request.
        EnviarButton.IsEnabled          = false;
        FalhaDeAcesso.Visibility        = Visibility.Collapsed;

        try
        {
            if (_modoReset)
                await ExecutarResetSenhaAsync();
            else
                await ExecutarLoginAsync();
        }
        catch (Exception ex)
        {
            ExibirErro(ex.Message);
        }
        finally
        {
            // Runs even after an exception, so the button is re-evaluated from the fields instead
            // of staying disabled.
            AtualizarBotaoEnviar();
        }
    }

    // -------------------------------------------------------------------------
    // Login — grava a workstation na SessaoUsuario e dispara LoginConcluido
    // -------------------------------------------------------------------------
    private async Task ExecutarLoginAsync()
    {
        // 1. Verificar se servidor já existe
        var jaServidor = await _validacaoService.ServidorJaExisteNaApiAsync();
        // Success here means a server is already registered, so this machine must not go on and
        // register as one.
        if (jaServidor.Sucesso)
        {
            GDMessageBox.Show(
                this,
                jaServidor.Mensagem,
                "Aviso",
                MessageBoxButton.OK,
                MessageBoxImage.Warning);
            return;
        }

        // 2. Autenticar na API
        var loginResult = await _validacaoService.ValidaUsuarioApiAsync(
            EmailTextEdit.Text, SenhaTextEdit.Password);

        if (!loginResult.Sucesso)
        {
            ExibirErro(string.IsNullOrWhiteSpace(loginResult.Mensagem)
                ? "Credenciais inválidas."
                : loginResult.Mensagem);
            return;
        }

        // 3. Registrar workstation e obter ID
        await _validacaoService.RegistrarWorkstationAsync(
            Environment.MachineName, "servidor");

        // The ID is stored in the session before activation, so it stays set even when activation
        // fails.
        int workstationId = await _validacaoService.ObterIdWorkstationAsync();
        _sessao.WorkstationId = workstationId;

        // 4. Ativar registro do servidor
        var ativarResult = await _validacaoService.AtivarRegistroServidorAsync(
            workstationId, _sessao.Cliente?.NumeroSerie ?? string.Empty);

        // A failed activation does not stop the login; only the serial update is skipped.
        if (ativarResult.Sucesso && ativarResult.Dados != null)
        {
            // Persiste o serial retornado da API
            await _validacaoService.AtualizarSerialWorkstationAsync(
                workstationId, ativarResult.Dados);
        }

        LoginConcluido?.Invoke(this, EventArgs.Empty);
    }

    // -------------------------------------------------------------------------
    // Reset de senha
    // -------------------------------------------------------------------------
    private async Task ExecutarResetSenhaAsync()
    {
        // Limpa o CNPJ digitado
        string cnpjCpf = EmailTextEdit.Text
            .Replace(".", "")                    // remove ponto do CNPJ formatado
            .Replace("-", "")                    // remove hífen
            .Replace("/", "");                   // remove barra do CNPJ formatado

        string email = SenhaResetTextEdit.Text;  // campo de email no modo reset

        var result = await _validacaoService.ResetarSenhaAsync(email, cnpjCpf);

        if (result.Sucesso)
        {
            // Switching back before the message box clears both fields, so the user returns to an
            // empty login form.
            RestaurarModoLogin();
            GDMessageBox.Show(
                this,
                string.IsNullOrWhiteSpace(result.Dados)
                    ? "E-mail enviado com sucesso."
                    : result.Dados,
                "Sucesso",
                MessageBoxButton.OK,
                MessageBoxImage.Information);
        }
        else
        {
            ExibirErro(string.IsNullOrWhiteSpace(result.Mensagem)
                ? "Falha ao resetar senha."
                : result.Mensagem);
        }
    }

    // -------------------------------------------------------------------------
    // Troca para modo reset
    // -------------------------------------------------------------------------
    private void EsqueciMinhaSenha_Click(object sender, RoutedEventArgs e)
    {
        EmailTextEdit.Text           = string.Empty;
        // Clearing the password keeps a stale value from being sent if the user later returns to
        // login mode.
        SenhaTextEdit.Password       = string.Empty;
        EmailLabel.Text              = "CNPJ\\CPF";        //Text= texto do layout, não variável
        SenhaLabel.Text              = "E-mail";           //Text= texto do layout, não variável
        SenhaTextEdit.Visibility        = Visibility.Collapsed;
        SenhaResetTextEdit.Visibility   = Visibility.Visible;
        EsqueciMinhaSenha.Visibility    = Visibility.Collapsed;  //esconde
        Title                        = "Recuperação de senha";
        _modoReset                   = true;
        // Needed because changing the mode does not fire EditValueChanged on the field that has
        // just become visible.
        AtualizarBotaoEnviar();
    }

    private void RestaurarModoLogin()
    {
        EmailTextEdit.Text               = string.Empty;
        SenhaResetTextEdit.Text          = string.Empty;
        EmailLabel.Text                  = "E-mail";
        SenhaLabel.Text                  = "Senha";
        SenhaTextEdit.Visibility         = Visibility.Visible;
        SenhaResetTextEdit.Visibility    = Visibility.Collapsed;
        EsqueciMinhaSenha.Visibility     = Visibility.Visible;   // volta visível
        Title                            = "Login";
        _modoReset                       = false;
        AtualizarBotaoEnviar();
    }

    private void ExibirErro(string mensagem)
    {
        FalhaDeAcessoText.Text   = mensagem;
        FalhaDeAcesso.Visibility = Visibility.Visible;
    }
}
