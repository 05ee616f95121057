/*
 * Builds the message dialog at run time from the options in GDMessageBoxOpcoes: the title, message
 * and icon, plus one button per configured option. Each button stores its result and closes the
 * window. The close button and Escape store the default result computed for the button set.
 * Resultado stays None if the window is closed any other way.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace PainelBririLix.UI.Wpf.Views;

public sealed partial class GDMessageBoxWindow : Window
{
    /// <summary>
    /// Set once in ConfigurarBotoes. It is read later by the close button and by Escape.
    /// </summary>
    private MessageBoxResult _resultadoPadrao;

    internal MessageBoxResult Resultado { get; private set; } = MessageBoxResult.None;

    internal GDMessageBoxWindow(
        string mensagem,
        string titulo,
        MessageBoxButton botoes,
        MessageBoxImage icone)
    {
        InitializeComponent();

        TxtTitulo.Text   = titulo;
        TxtMensagem.Text = mensagem;

        ConfigurarIcone(icone);
        ConfigurarBotoes(botoes);
    }

    private void ConfigurarIcone(MessageBoxImage icone)
    {
        var config = GDMessageBoxOpcoes.ResolverIcone(icone);
        // With no symbol, the icon elements are left as they are.
        if (config.Simbolo is null) return;

        TxtIcone.Text            = config.Simbolo;
        IconCirculo.Background   = new SolidColorBrush(config.Cor);
        IconCirculo.Visibility   = Visibility.Visible;
    }

    private void ConfigurarBotoes(MessageBoxButton botoes)
    {
        _resultadoPadrao = GDMessageBoxOpcoes.ResultadoPadrao(botoes);

        foreach (var botao in GDMessageBoxOpcoes.ResolverBotoes(botoes))
            AdicionarBotao(botao.Texto, botao.Resultado, botao.Primario);
    }

    private void AdicionarBotao(string texto, MessageBoxResult resultado, bool primary)
    {
        var btn = CriarBotao(texto, primary);
        // Each lambda captures its own result, so the clicked button decides what Show returns.
        btn.Click += (_, _) => { Resultado = resultado; Close(); };
        // IsDefault lets Enter activate the primary button.
        if (primary) btn.IsDefault = true;
        PainelBotoes.Children.Add(btn);
    }

    private Button CriarBotao(string texto, bool primary)
    {
        var btn = new Button
        {
            Content = texto,
            Width   = 90,
            Height  = 32,
            Margin  = new Thickness(8, 0, 0, 0)
        };
        // The style keys must exist as resources reachable from this window.
        btn.Style = (Style)FindResource(primary ? "BtnPrimario" : "BtnSecundario");
        return btn;
    }

    private void BtnFechar_Click(object sender, RoutedEventArgs e)
    {
        Resultado = _resultadoPadrao;
        Close();
    }

    private void Window_KeyDown(object sender, KeyEventArgs e)
    {
        if (e.Key == Key.Escape)
        {
            Resultado = _resultadoPadrao;
            Close();
        }
    }
}
