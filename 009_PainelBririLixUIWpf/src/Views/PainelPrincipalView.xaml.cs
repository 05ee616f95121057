using System.Windows;
using PainelBririLix.UI.Wpf.ViewModels;

namespace PainelBririLix.UI.Wpf.Views;

public partial class PainelPrincipalView
{
    private readonly PainelPrincipalViewModel _vm;

    public PainelPrincipalView(PainelPrincipalViewModel vm)
    {
        InitializeComponent();
        DataContext = _vm = vm;
        // Initialization waits for Loaded so it starts only after the window has been shown.
        Loaded += async (_, _) => await vm.InicializarAsync();

        // Each accordion item runs its navigation command on selection; the commands receive no
        // parameter.
        NavCliente.Selected     += (_, _) => vm.NavigarClienteInfoCommand.Execute(null);
        NavProdutos.Selected    += (_, _) => vm.NavigarProdutosCommand.Execute(null);
        NavWorkstations.Selected+= (_, _) => vm.NavigarWorkstationsCommand.Execute(null);
        NavAvisos.Selected      += (_, _) => vm.NavigarAvisosCommand.Execute(null);
    }
}
