/*
 * Prompts for a user name and password for the network resource passed in. Usuario and Senha are
 * only filled when the user confirms with a non-blank name. In that case DialogResult is true;
 * Cancel sets it to false.
 */
using System.Windows;

namespace PainelBririLix.UI.Wpf.Views;

public partial class CredenciaisRedeWindow : Window
{
    public string Usuario { get; private set; } = string.Empty;
    public string Senha { get; private set; } = string.Empty;

    public CredenciaisRedeWindow(string recursoRede)
    {
        InitializeComponent();
        TxtRecurso.Text = recursoRede;
        Loaded += (_, _) => TxtUsuario.Focus();
    }

    /// <summary>
    /// Public so callers can also show a message. Clearing the password and focusing it leaves the
    /// user ready to type it again.
    /// </summary>
    public void ExibirErro(string mensagem)
    {
        TxtErro.Text = mensagem;
        PainelErro.Visibility = Visibility.Visible;
        TxtSenha.Clear();
        TxtSenha.Focus();
    }

    private void Campo_KeyDown(object sender, System.Windows.Input.KeyEventArgs e)
    {
        if (e.Key == System.Windows.Input.Key.Enter)
            Conectar();
    }

    private void BtnConectar_Click(object sender, RoutedEventArgs e) => Conectar();
    private void BtnCancelar_Click(object sender, RoutedEventArgs e)
    {
        DialogResult = false;
        Close();
    }

    private void Conectar()
    {
        // A blank name shows the error, which clears the password, then moves focus back to the
        // name field.
        if (string.IsNullOrWhiteSpace(TxtUsuario.Text))
        {
            ExibirErro("Informe o nome de usuário para continuar.");
            TxtUsuario.Focus();
            return;
        }

        // The name is trimmed, but the password is kept exactly as typed.
        Usuario = TxtUsuario.Text.Trim();
        Senha = TxtSenha.Password;
        DialogResult = true;
        Close();
    }
}
