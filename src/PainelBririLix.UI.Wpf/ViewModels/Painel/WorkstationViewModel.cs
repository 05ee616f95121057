using CommunityToolkit.Mvvm.ComponentModel;

namespace PainelBririLix.UI.Wpf.ViewModels.Painel;

/// <summary>
/// Seção "workstations" do painel, exibida por WorkstationView. A view ainda não tem conteúdo.
/// </summary>
public sealed partial class WorkstationViewModel : ObservableObject
{
}
