// Stand-in for DevExpress.Xpf.Editors (DevExpress WPF, not served by any registry): TextEdit and
// PasswordBoxEdit with the Text/Password members and the EditValueChanged event the panel uses,
// built on WPF's TextBox and PasswordBox.
using System.Windows;
using System.Windows.Controls;

namespace DevExpress.Xpf.Editors;

public class EditValueChangedEventArgs : RoutedEventArgs
{
}

public delegate void EditValueChangedEventHandler(object sender, EditValueChangedEventArgs e);

/// <summary>Single-line text editor: a WPF <see cref="TextBox"/>; every text change is an edit-value change.</summary>
public class TextEdit : TextBox
{
    public event EditValueChangedEventHandler? EditValueChanged;

    protected override void OnTextChanged(TextChangedEventArgs e)
    {
        base.OnTextChanged(e);
        EditValueChanged?.Invoke(this, new EditValueChangedEventArgs());
    }
}

/// <summary>
/// Password editor. WPF's PasswordBox is sealed, so this control hosts one and exposes its
/// Password.
/// </summary>
public class PasswordBoxEdit : ContentControl
{
    private readonly PasswordBox _caixa = new();

    public event EditValueChangedEventHandler? EditValueChanged;

    public PasswordBoxEdit()
    {
        Content = _caixa;
        Focusable = false;
        _caixa.PasswordChanged += (_, _) => EditValueChanged?.Invoke(this, new EditValueChangedEventArgs());
    }

    public string Password
    {
        get => _caixa.Password;
        set => _caixa.Password = value ?? string.Empty;
    }
}
