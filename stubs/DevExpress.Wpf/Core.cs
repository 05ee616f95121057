// Stand-in for DevExpress.Xpf.Core (DevExpress WPF, not served by any registry): the theme helper
// and SimpleButton, the only members of it the panel uses.
using System.Windows.Controls;

namespace DevExpress.Xpf.Core;

/// <summary>
/// Holds the application theme name. The stand-in has no themes: controls keep the WPF look.
/// </summary>
public static class ApplicationThemeHelper
{
    public static string? ApplicationThemeName { get; set; }
}

/// <summary>DevExpress button: a WPF <see cref="Button"/>.</summary>
public class SimpleButton : Button
{
}
