using CommunityToolkit.Mvvm.ComponentModel;

namespace PainelBririLix.UI.Wpf.ViewModels.Painel;

/// <summary>
/// Seção "avisos" do painel, exibida por AvisosView. A view ainda não tem conteúdo.
/// </summary>
public sealed partial class AvisosViewModel : ObservableObject
{
}
