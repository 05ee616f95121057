/*
 * Shows the custom message window as a modal dialog and returns the button result it recorded. The
 * owner is optional; the overload without one passes null, and then no Owner is set.
 */
using System.Windows;

namespace PainelBririLix.UI.Wpf.Views;

public static class GDMessageBox
{
    public static MessageBoxResult Show(
        Window? owner,
        string mensagem,
        string titulo,
        MessageBoxButton botoes = MessageBoxButton.OK,
        MessageBoxImage icone = MessageBoxImage.None)
    {
        var janela = new GDMessageBoxWindow(mensagem, titulo, botoes, icone);
        if (owner is not null) janela.Owner = owner;
        janela.ShowDialog();
        return janela.Resultado;
    }

    public static MessageBoxResult Show(
        string mensagem,
        string titulo,
        MessageBoxButton botoes = MessageBoxButton.OK,
        MessageBoxImage icone = MessageBoxImage.None)
        => Show(null, mensagem, titulo, botoes, icone);
}
