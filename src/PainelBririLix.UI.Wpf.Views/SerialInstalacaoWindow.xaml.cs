/*
 * Dialog that asks for an installation serial. Confirming trims the text and rejects blank input
 * with an inline error. Otherwise it stores the value in Serial and sets DialogResult to true.
 * Cancelling clears Serial and sets DialogResult to false. Enter and Escape call the same two
 * handlers.
 */
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;

namespace PainelBririLix.UI.Wpf.Views;

/// <summary>
/// Janela para coleta do serial de instalação.
/// </summary>
public partial class SerialInstalacaoWindow : Window
{
    /// <summary>
    /// Serial confirmado pelo usuário. Null se o usuário cancelou.
    /// </summary>
    public string? Serial { get; private set; }

    public SerialInstalacaoWindow()
    {
        InitializeComponent();

        // Focusing and selecting all lets the user type straight away, replacing any text already
        // in the box.
        Loaded += (_, _) => {
            SerialBox.Focus();
            SerialBox.SelectAll();
        };

        MouseLeftButtonDown += ( _, e ) => {
            // DragMove requires the left button to be held, so the check guards the call and lets
            // the window be dragged from any point that no child control handles.
            if ( e.ButtonState == MouseButtonState.Pressed )
                DragMove();
        };
    }

    private void OnConfirmar( object sender, RoutedEventArgs e )
    {
        // The value is trimmed before the blank check, so Serial never keeps surrounding spaces.
        var valor = SerialBox.Text.Trim();

        if ( string.IsNullOrWhiteSpace( valor ) )
        {
            ExibirErro( "O serial de instalação é obrigatório." );
            return;
        }

        LimparErro();
        Serial = valor;
        // Setting DialogResult closes a window opened with ShowDialog and becomes its return
        // value.
        DialogResult = true;
    }

    private void OnCancelar( object sender, RoutedEventArgs e )
    {
        Serial = null;
        DialogResult = false;
    }

    protected override void OnKeyDown( KeyEventArgs e )
    {
        switch ( e.Key )
        {
            case Key.Enter:
                OnConfirmar( this, new RoutedEventArgs() );
                // Enter and Escape are marked handled after routing to the button handlers; the
                // base handler still runs afterwards.
                e.Handled = true;
                break;
            case Key.Escape:
                OnCancelar( this, new RoutedEventArgs() );
                e.Handled = true;
                break;
        }

        base.OnKeyDown( e );
    }

    private void ExibirErro( string mensagem )
    {
        ErroText.Text = mensagem;
        ErroBorder.Visibility = Visibility.Visible;
        // The error state is shown by a reddish border on the serial box; LimparErro restores the
        // neutral colour.
        SerialBorder.BorderBrush = new SolidColorBrush( Color.FromRgb( 0xFE, 0xB2, 0xB2 ) );
    }

    private void LimparErro()
    {
        ErroBorder.Visibility = Visibility.Collapsed;
        SerialBorder.BorderBrush = new SolidColorBrush( Color.FromRgb( 0xCB, 0xD5, 0xE0 ) );
    }
}
