/*
 * Mirrors a PasswordBox's Password into a bindable string attached property that binds two-way by
 * default. Each direction detaches the PasswordChanged handler while writing, so one change cannot
 * bounce back and forth.
 */
using System.Windows;
using System.Windows.Controls;

namespace PainelBririLix.UI.Wpf.Infrastructure;

/// <summary>
/// Anexa propriedade para bind de <see cref="PasswordBox.Password"/> em ViewModels MVVM.
/// </summary>
public static class PasswordHelper
{
    public static readonly DependencyProperty BoundPasswordProperty =
        DependencyProperty.RegisterAttached(
            "BoundPassword",
            typeof(string),
            typeof(PasswordHelper),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnBoundPasswordChanged));

    /// <summary>
    /// A null stored value reads as an empty string.
    /// </summary>
    public static string GetBoundPassword(PasswordBox box) => (string?)box.GetValue(BoundPasswordProperty) ?? string.Empty;

    public static void SetBoundPassword(PasswordBox box, string value) => box.SetValue(BoundPasswordProperty, value);

    private static void OnBoundPasswordChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        if (d is not PasswordBox box)
            return;

        // Detaching stops the Password assignment below from raising PasswordChanged and writing
        // the value straight back.
        box.PasswordChanged -= OnPasswordChanged;
        var novo = e.NewValue as string ?? string.Empty;
        if (box.Password != novo)
            box.Password = novo;
        box.PasswordChanged += OnPasswordChanged;
    }

    private static void OnPasswordChanged(object sender, RoutedEventArgs e)
    {
        if (sender is not PasswordBox box)
            return;

        // SetBoundPassword triggers OnBoundPasswordChanged, which finds the values already equal
        // and leaves Password untouched.
        box.PasswordChanged -= OnPasswordChanged;
        SetBoundPassword(box, box.Password);
        box.PasswordChanged += OnPasswordChanged;
    }
}
