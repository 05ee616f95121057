using System.Windows;

namespace PainelBririLix.UI.Wpf.Infrastructure;

/// <summary>
/// Navegação entre Views (janelas WPF) via serviço de aplicação — sem vazar lógica de UI para o Domain.
/// </summary>
public interface INavigationService
{
    /// <summary>
    /// TView must be registered in the container. The resolved window replaces the current main
    /// window, which is then closed.
    /// </summary>
    void NavegarPara<TView>() where TView : Window;
}
