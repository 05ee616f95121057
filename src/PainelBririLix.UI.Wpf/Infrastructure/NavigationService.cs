/*
 * Replaces the application's main window with a window of the requested type. The new window is
 * resolved from the injected provider, made MainWindow and shown, and then the previous main
 * window is closed.
 */
using Microsoft.Extensions.DependencyInjection;
using System.Windows;

namespace PainelBririLix.UI.Wpf.Infrastructure;

using Application = System.Windows.Application;

/// <summary>
/// Navegação entre janelas WPF — resolve novas janelas via <see cref="IServiceProvider"/>.
/// </summary>
public sealed class NavigationService : INavigationService
{
    private readonly IServiceProvider _sp;

    public NavigationService(IServiceProvider sp) => _sp = sp;

    public void NavegarPara<TView>() where TView : Window
    {
        // The current window is captured first and closed last, after the new one is shown.
        var viewAtual = Application.Current.MainWindow;
        var novaView = _sp.GetRequiredService<TView>();

        Application.Current.MainWindow = novaView;
        novaView.Show();

        viewAtual?.Close();
    }
}
