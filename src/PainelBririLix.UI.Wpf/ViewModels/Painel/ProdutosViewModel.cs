using CommunityToolkit.Mvvm.ComponentModel;

namespace PainelBririLix.UI.Wpf.ViewModels.Painel;

/// <summary>
/// Seção "produtos contratados" do painel, exibida por ProdutosView. A view ainda não tem conteúdo.
/// </summary>
public sealed partial class ProdutosViewModel : ObservableObject
{
}
