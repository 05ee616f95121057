/*
 * Code-behind for a user control that only loads its XAML layout.
 */
using System.Windows.Controls;

namespace PainelBririLix.UI.Wpf.Views.Painel;

public partial class WorkstationView : UserControl
{
    public WorkstationView()
    {
        InitializeComponent();
    }
}
