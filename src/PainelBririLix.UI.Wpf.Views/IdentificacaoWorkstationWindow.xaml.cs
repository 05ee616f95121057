/*
 * Asks the user to confirm or edit the name of this workstation, starting from the machine name. A
 * blank entry falls back to the machine name. Confirming always sets DialogResult to true; this
 * window has no cancel path of its own.
 */
using System.Windows;
using System.Windows.Input;

namespace PainelBririLix.UI.Wpf.Views;

public partial class IdentificacaoWorkstationWindow : Window
{
    public string NomeWorkstation { get; private set; } = Environment.MachineName;

    public IdentificacaoWorkstationWindow()
    {
        InitializeComponent();
        TxtNome.Text = Environment.MachineName;
        // Selecting all the text lets the user overwrite the suggested name by simply typing.
        Loaded += (_, _) =>
        {
            TxtNome.Focus();
            TxtNome.SelectAll();
        };
    }

    private void BtnConfirmar_Click(object sender, RoutedEventArgs e) => Confirmar();

    private void TxtNome_KeyDown(object sender, KeyEventArgs e)
    {
        if (e.Key == Key.Enter)
            Confirmar();
    }

    private void Confirmar()
    {
        // For example, "  PC01 " becomes "PC01", and a name of spaces only becomes
        // Environment.MachineName.
        NomeWorkstation = string.IsNullOrWhiteSpace(TxtNome.Text)
            ? Environment.MachineName
            : TxtNome.Text.Trim();

        DialogResult = true;
        Close();
    }
}
