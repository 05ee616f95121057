/*
 * Connects a LoginViewModel to this window by answering its requests. Message requests become a
 * message box with a mapped icon, and serial requests open a modal serial window owned by this
 * one. Both handlers are detached on close, saved credentials load once the window is loaded, and
 * a button swaps between the masked and the plain password editors.
 */
using System.Windows;
using System.Windows.Controls;
using PainelBririLix.UI.Wpf.Infrastructure;
using PainelBririLix.UI.Wpf.ViewModels;

namespace PainelBririLix.UI.Wpf.Views;

public partial class LoginView : Window
{
    public LoginView(LoginViewModel vm)
    {
        InitializeComponent();
        DataContext = vm;

        vm.SolicitarDialogo += OnSolicitarDialogo;
        vm.SolicitarSerial  += OnSolicitarSerial;
        // Unsubscribing here stops the view model from keeping a closed window alive or raising
        // dialogs on it.
        Closed += (_, _) =>
        {
            vm.SolicitarDialogo -= OnSolicitarDialogo;
            vm.SolicitarSerial  -= OnSolicitarSerial;
        };

        Loaded += async (_, _) => await vm.CarregarCredenciaisSalvasAsync();
    }

    private void OnSolicitarDialogo(object? sender, DialogRequest req)
    {
        var icone = req.Icone switch
        {
            IconeDialogo.Aviso => MessageBoxImage.Warning,
            IconeDialogo.Erro  => MessageBoxImage.Error,
            _                  => MessageBoxImage.Information,
        };
        GDMessageBox.Show(this, req.Mensagem, req.Titulo, MessageBoxButton.OK, icone);
    }

    private string? OnSolicitarSerial()
    {
        var dlg = new SerialInstalacaoWindow { Owner = this };
        dlg.ShowDialog();
        // Returns whatever the dialog left in Serial, however it was closed.
        return dlg.Serial;
    }

    private void BtnToggleSenha_Click(object sender, System.Windows.RoutedEventArgs e)
    {
        var vm   = (LoginViewModel)DataContext;
        vm.SenhaVisivel = !vm.SenhaVisivel;

        if (vm.SenhaVisivel)
        {
            SenhaVisivelTextEdit.Focus();
            // Putting the caret after the last character lets typing continue where the masked
            // editor left off.
            SenhaVisivelTextEdit.CaretIndex = SenhaVisivelTextEdit.Text.Length;
        }
        else
        {
            SenhaTextEdit.Focus();
        }
    }
}
