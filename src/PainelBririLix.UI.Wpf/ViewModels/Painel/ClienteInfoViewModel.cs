using CommunityToolkit.Mvvm.ComponentModel;

namespace PainelBririLix.UI.Wpf.ViewModels.Painel;

/// <summary>
/// Seção "dados do cliente" do painel, exibida por ClienteInfoView. A view ainda não tem conteúdo.
/// </summary>
public sealed partial class ClienteInfoViewModel : ObservableObject
{
}
