/*
 * Code-behind for a user control that only loads its XAML layout.
 */
using System.Windows.Controls;

namespace PainelBririLix.UI.Wpf.Views.Painel;

public partial class ProdutosView : UserControl
{
    public ProdutosView()
    {
        InitializeComponent();
    }
}
