/*
 * Drives a window with two modes: e-mail/password login and password reset by CNPJ/CPF plus
 * e-mail. The Enter key and the send button both call EnviarAsync, which dispatches on _modoReset
 * and then re-evaluates the button. A successful login checks the server, validates the user,
 * registers the workstation, stores its id in the shared SessaoUsuario, tries to activate the
 * server serial and finally raises LoginConcluido.
 */
using System;
using System.Threading.Tasks;
using System.Windows;
using PainelBririLix.Application.Services;
using PainelBririLix.Application.Session;

namespace PainelBririLix.UI.Wpf.Views;

public partial class LoginWindow : Window
{
    public event EventHandler? LoginConcluido;

    private readonly IValidacaoService _validacaoService;
    private readonly SessaoUsuario _sessao;
    /// <summary>
    /// Decides which second field counts as filled, which labels show and which service call
    /// EnviarAsync makes; set only by EsqueciMinhaSenha_Click and RestaurarModoLogin.
    /// </summary>
    private bool _modoReset = false;

    public LoginWindow(IValidacaoService validacaoService, SessaoUsuario sessao)
    {
        InitializeComponent();
        _validacaoService = validacaoService;
        _sessao = sessao;
    }

    private void AtualizarBotaoEnviar()
    {
        string email = EmailTextEdit.Text ?? string.Empty;
        // In reset mode the second field is the plain e-mail editor; otherwise it is the masked
        // password editor.
        string senha = _modoReset ? SenhaResetTextEdit.Text ?? string.Empty : SenhaTextEdit.Password ?? string.Empty;
        EnviarButton.IsEnabled = !string.IsNullOrWhiteSpace(email) && !string.IsNullOrWhiteSpace(senha);
    }

    private void Campo_EditValueChanged(object sender, DevExpress.Xpf.Editors.EditValueChangedEventArgs e) => AtualizarBotaoEnviar();

    protected override void OnPreviewKeyDown(System.Windows.Input.KeyEventArgs e)
    {
        base.OnPreviewKeyDown(e);
        // Checking IsEnabled means Enter does nothing while a submission is running or a field is
        // blank.
        if (e.Key == System.Windows.Input.Key.Enter && EnviarButton.IsEnabled)
        {
            // Marking it handled keeps Enter from also reaching the focused control.
            e.Handled = true;
            _ = EnviarAsync();
        }
    }

    private async void EnviarButton_Click(object sender, RoutedEventArgs e) => await EnviarAsync();

    private async Task EnviarAsync()
    {
        // Disabling first blocks a second submission during the awaits; the finally block
        // re-enables it from the field contents even if a call throws.
        EnviarButton.IsEnabled = false;
        FalhaDeAcesso.Visibility = Visibility.Collapsed;
        try
        {
            if (_modoReset) await ExecutarResetSenhaAsync();
            else            await ExecutarLoginAsync();
        }
        finally { AtualizarBotaoEnviar(); }
    }

    private async Task ExecutarLoginAsync()
    {
        var existe = await _validacaoService.ServidorJaExisteNaApiAsync();

        // A successful result here means the server is already registered, so login stops with its
        // message as a warning.
        if (existe.Sucesso)
        {
            GDMessageBox.Show(this, existe.Mensagem, "Aviso", MessageBoxButton.OK, MessageBoxImage.Warning);
            return;
        }

        var usuario = await _validacaoService.ValidaUsuarioApiAsync(EmailTextEdit.Text, SenhaTextEdit.Password);

        if (!usuario.Sucesso)
        {
            ExibirErro(string.IsNullOrWhiteSpace(usuario.Mensagem)
                ? "Credenciais inválidas."
                : usuario.Mensagem);
            return;
        }

        await _validacaoService.RegistrarWorkstationAsync(Environment.MachineName, "servidor");
        int workstationId = await _validacaoService.ObterIdWorkstationAsync();
        // The id is stored in the session before activation, which uses the same id.
        _sessao.WorkstationId = workstationId;

        var ativar = await _validacaoService.AtivarRegistroServidorAsync(workstationId, _sessao.Cliente?.NumeroSerie ?? string.Empty);
        // The serial is written only when activation succeeded and returned data; otherwise login
        // still completes.
        if (ativar.Sucesso && ativar.Dados != null)
            await _validacaoService.AtualizarSerialWorkstationAsync(workstationId, ativar.Dados);

        LoginConcluido?.Invoke(this, EventArgs.Empty);
    }

    private async Task ExecutarResetSenhaAsync()
    {
        // Strips the mask characters, so "123.456.789-00" becomes "12345678900".
        string cnpjcpf = EmailTextEdit.Text.Replace(".", "").Replace("-", "").Replace("/", "");
        // In reset mode the second field holds the e-mail, matching the swapped labels.
        string email   = SenhaResetTextEdit.Text;

        var result = await _validacaoService.ResetarSenhaAsync(email, cnpjcpf);

        if (result.Sucesso)
        {
            // Restoring first means the success box appears over the login layout with cleared
            // fields.
            RestaurarModoLogin();
            GDMessageBox.Show(this, string.IsNullOrWhiteSpace(result.Dados) ? "E-mail enviado com sucesso." : result.Dados, "Sucesso", MessageBoxButton.OK, MessageBoxImage.Information);
        }
        else
            ExibirErro(string.IsNullOrWhiteSpace(result.Mensagem) ? "Falha ao resetar senha." : result.Mensagem);
    }

    private void EsqueciMinhaSenha_Click(object sender, RoutedEventArgs e)
    {
        EmailTextEdit.Text  = string.Empty;
        // Clears the password before it is hidden so it cannot be sent later.
        SenhaTextEdit.Password     = string.Empty;
        EmailLabel.Text         = "CNPJ\\CPF";
        SenhaLabel.Text         = "E-mail";
        SenhaTextEdit.Visibility      = Visibility.Collapsed;
        SenhaResetTextEdit.Visibility = Visibility.Visible;
        EsqueciMinhaSenha.Visibility       = Visibility.Collapsed;
        Title          = "Recuperação de senha";
        _modoReset     = true;
        AtualizarBotaoEnviar();
    }

    private void RestaurarModoLogin()
    {
        EmailTextEdit.Text  = string.Empty;
        SenhaResetTextEdit.Text     = string.Empty;
        EmailLabel.Text         = "E-mail";
        SenhaLabel.Text         = "Senha";
        SenhaTextEdit.Visibility      = Visibility.Visible;
        SenhaResetTextEdit.Visibility = Visibility.Collapsed;
        EsqueciMinhaSenha.Visibility       = Visibility.Visible;
        Title          = "Login";
        _modoReset     = false;
        AtualizarBotaoEnviar();
    }

    private void ExibirErro(string mensagem)
    {
        FalhaDeAcessoText.Text = mensagem;
        FalhaDeAcesso.Visibility = Visibility.Visible;
    }
}
