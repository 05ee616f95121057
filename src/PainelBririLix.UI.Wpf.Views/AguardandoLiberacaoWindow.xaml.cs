using System.Windows;

namespace PainelBririLix.UI.Wpf.Views;

/// <summary>
/// Informa que esta workstation aguarda a liberação do administrador. Quem abre a janela encerra
/// o aplicativo quando ela fecha.
/// </summary>
public partial class AguardandoLiberacaoWindow : Window
{
    /// <param name="eraNova">True quando a máquina acabou de ser detectada como nova; false
    /// quando já era conhecida e continua aguardando.</param>
    public AguardandoLiberacaoWindow(bool eraNova)
    {
        InitializeComponent();

        TxtTitulo.Text = eraNova
            ? "Nova workstation detectada."
            : "Workstation aguardando liberação.";
        TxtMensagem.Text = eraNova
            ? "Esta máquina foi cadastrada e aguarda a liberação pelo administrador. " +
              "Abra o painel novamente depois que o acesso for liberado."
            : "O acesso desta máquina ainda não foi liberado pelo administrador. " +
              "Abra o painel novamente depois que o acesso for liberado.";
    }

    private void BtnFechar_Click(object sender, RoutedEventArgs e) => Close();
}
