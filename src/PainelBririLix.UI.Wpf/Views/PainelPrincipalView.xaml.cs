using System.Windows;
using PainelBririLix.Application.Services;
using PainelBririLix.UI.Wpf.ViewModels;
using Serilog;

namespace PainelBririLix.UI.Wpf.Views;

public partial class PainelPrincipalView
{
    private readonly PainelPrincipalViewModel _vm;
    private readonly IReleaseNotesLocalService _releaseNotes;

    public PainelPrincipalView(PainelPrincipalViewModel vm, IReleaseNotesLocalService releaseNotes)
    {
        _releaseNotes = releaseNotes;
        InitializeComponent();
        DataContext = _vm = vm;
        // The app runs with OnExplicitShutdown, so closing the panel must end it.
        Closed += (_, _) => System.Windows.Application.Current?.Shutdown();
        // Initialization waits for Loaded so it starts only after the window has been shown.
        Loaded += async (_, _) => await vm.InicializarAsync();

        // Each accordion item runs its navigation command on selection; the commands receive no
        // parameter.
        NavCliente.Selected     += (_, _) => vm.NavegarClienteInfoCommand.Execute(null);
        NavProdutos.Selected    += (_, _) => vm.NavegarProdutosCommand.Execute(null);
        NavWorkstations.Selected+= (_, _) => vm.NavegarWorkstationsCommand.Execute(null);
        NavAvisos.Selected      += (_, _) => vm.NavegarAvisosCommand.Execute(null);
    }

    /// <summary>
    /// Chamado depois que o painel aparece: exibe as notas da versão ainda não vistas nesta
    /// workstation e as marca como exibidas.
    /// </summary>
    public async void LiberarExibicao()
    {
        try
        {
            var notas = await _releaseNotes.VerificarPendenteAsync();
            if (notas is null) return;

            new ReleaseNotesWindow(notas) { Owner = this }.ShowDialog();
            await _releaseNotes.MarcarComoExibidoAsync();
        }
        catch (Exception ex)
        {
            Log.Warning(ex, "[PAINEL] Falha ao exibir as notas de versão.");
        }
    }
}
