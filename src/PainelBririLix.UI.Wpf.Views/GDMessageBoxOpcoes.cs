/*
 * Maps the standard WPF MessageBoxImage and MessageBoxButton values to the glyph, colour, buttons
 * and fallback result used by the custom message window. Each switch ends with a fallback for
 * values it does not list.
 */
using System.Windows;
using System.Windows.Media;

namespace PainelBririLix.UI.Wpf.Views;

internal static class GDMessageBoxOpcoes
{
    internal sealed record IconeConfig(string Simbolo, Color Cor);
    internal sealed record BotaoConfig(string Texto, MessageBoxResult Resultado, bool Primario);

    /// <summary>
    /// Information and Question share the same blue and differ only in glyph. Any other value, such
    /// as None, yields a null symbol, which ConfigurarIcone treats as "no icon".
    /// </summary>
    internal static IconeConfig ResolverIcone(MessageBoxImage icone) => icone switch
    {
        MessageBoxImage.Error or MessageBoxImage.Stop
            => new("✕", Color.FromRgb(231, 76,  60)),
        MessageBoxImage.Warning
            => new("!", Color.FromRgb(230, 126, 34)),
        MessageBoxImage.Information
            => new("i", Color.FromRgb(0,   129, 179)),
        MessageBoxImage.Question
            => new("?", Color.FromRgb(0,   129, 179)),
        _
            => new(null!, Colors.Transparent)
    };

    /// <summary>
    /// In each list the primary button comes last, after the secondary ones, and it is the only one
    /// marked primary. For example, YesNo gives "Não" (No) then "Sim" (Yes). An unlisted value
    /// gives no buttons at all.
    /// </summary>
    internal static IReadOnlyList<BotaoConfig> ResolverBotoes(MessageBoxButton botoes) => botoes switch
    {
        MessageBoxButton.OK
            => [new("OK", MessageBoxResult.OK, Primario: true)],

        MessageBoxButton.OKCancel
            => [new("Cancelar", MessageBoxResult.Cancel, Primario: false),
                new("OK",       MessageBoxResult.OK,     Primario: true)],

        MessageBoxButton.YesNo
            => [new("Não",      MessageBoxResult.No,  Primario: false),
                new("Sim",      MessageBoxResult.Yes, Primario: true)],

        MessageBoxButton.YesNoCancel
            => [new("Cancelar", MessageBoxResult.Cancel, Primario: false),
                new("Não",      MessageBoxResult.No,     Primario: false),
                new("Sim",      MessageBoxResult.Yes,    Primario: true)],

        _   => []
    };

    /// <summary>
    /// This is the result used when the box is dismissed by its close button or Escape, so it is
    /// always the non-committing choice. For example, a YesNo box closed with Escape returns No,
    /// and OK returns OK.
    /// </summary>
    internal static MessageBoxResult ResultadoPadrao(MessageBoxButton botoes) => botoes switch
    {
        MessageBoxButton.OK          => MessageBoxResult.OK,
        MessageBoxButton.OKCancel    => MessageBoxResult.Cancel,
        MessageBoxButton.YesNo       => MessageBoxResult.No,
        MessageBoxButton.YesNoCancel => MessageBoxResult.Cancel,
        _                            => MessageBoxResult.None
    };
}
