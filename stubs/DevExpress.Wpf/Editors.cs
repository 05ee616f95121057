// Stand-in for DevExpress.Xpf.Editors (DevExpress WPF, not served by any registry): TextEdit and
// PasswordBoxEdit with the Text/Password members and the EditValueChanged event the panel uses,
// built on WPF's TextBox and PasswordBox.
using System.Windows;
using System.Windows.Controls;

namespace DevExpress.Xpf.Editors;

public class EditValueChangedEventArgs : RoutedEventArgs
{
    public EditValueChangedEventArgs(object? oldValue, object? newValue)
    {
        OldValue = oldValue;
        NewValue = newValue;
    }

    public object? OldValue { get; }
    public object? NewValue { get; }
}

public delegate void EditValueChangedEventHandler(object sender, EditValueChangedEventArgs e);

/// <summary>Single-line text editor: a WPF <see cref="TextBox"/>; every text change is an edit-value change.</summary>
public class TextEdit : TextBox
{
    private string _anterior = string.Empty;

    public event EditValueChangedEventHandler? EditValueChanged;

    protected override void OnTextChanged(TextChangedEventArgs e)
    {
        base.OnTextChanged(e);
        var anterior = _anterior;
        _anterior = Text;
        EditValueChanged?.Invoke(this, new EditValueChangedEventArgs(anterior, Text));
    }
}

/// <summary>
/// Password editor. WPF's PasswordBox is sealed, so this control hosts one and exposes its
/// Password.
/// </summary>
public class PasswordBoxEdit : ContentControl
{
    private readonly PasswordBox _caixa = new();
    private string _anterior = string.Empty;

    public event EditValueChangedEventHandler? EditValueChanged;

    public PasswordBoxEdit()
    {
        Content = _caixa;
        Focusable = false;
        _caixa.PasswordChanged += (_, _) =>
        {
            var anterior = _anterior;
            _anterior = _caixa.Password;
            EditValueChanged?.Invoke(this, new EditValueChangedEventArgs(anterior, _caixa.Password));
        };
    }

    public string Password
    {
        get => _caixa.Password;
        set => _caixa.Password = value ?? string.Empty;
    }
}
