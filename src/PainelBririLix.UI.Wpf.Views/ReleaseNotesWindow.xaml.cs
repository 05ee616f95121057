/*
 * Shows one release-notes entry in a window. The constructor stores the entry and leaves all
 * filling to the Loaded event. That handler sizes the window to 80% of the work area, writes the
 * version and formatted date into the header, then builds one bullet row per item into
 * PainelItens. Dates go through FormatarData, which tries a strict year-month-day parse, then a
 * looser invariant-culture parse, and otherwise shows the raw text. BtnFechar_Click closes the
 * window, and Window_KeyDown closes it on Escape or Return.
 */
using PainelBririLix.Domain.Entities;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace PainelBririLix.UI.Wpf.Views;

public partial class ReleaseNotesWindow : Window
{
    /// <summary>
    /// Entry passed in by the caller; it is only read, by the Loaded-time fill methods.
    /// </summary>
    private readonly ReleaseNotesEntry _entry;

    public ReleaseNotesWindow(ReleaseNotesEntry entry)
    {
        InitializeComponent();
        _entry = entry;
        // Filling waits for Loaded; the entry is already stored by then, so the handlers can read
        // it.
        Loaded += OnLoaded;
    }

    // ======================================================================

    private void OnLoaded( object sender, RoutedEventArgs e )
    {
        RedimensionarParaTela();
        PreencherHeader();
        PreencherItens();
    }

    // ======================================================================
    // Redimensiona para 80% da área de trabalho, centralizado
    // ======================================================================

    private void RedimensionarParaTela()
    {
        // WorkArea excludes the taskbar, and adding area.Left/Top centres the window on the work
        // area even when it does not start at 0,0. Example: a 1920x1040 work area at 0,0 gives
        // Width 1536, Height 832, Left (1920-1536)/2 = 192 and Top (1040-832)/2 = 104.
        var area = SystemParameters.WorkArea;

        Width = area.Width * 0.8;
        Height = area.Height * 0.8;
        Left = area.Left + (area.Width - Width) / 2.0;
        Top = area.Top + (area.Height - Height) / 2.0;
    }

    // ======================================================================
    // Header — versão, título e data
    // ======================================================================

    private void PreencherHeader()
    {
        // The badge gets a "v" prefix, while the title uses the bare version string.
        TxtBadgeVersao.Text = $"v{_entry.Versao}";
        TxtTitulo.Text = $"Painel Zentevo Data {_entry.Versao}";
        TxtData.Text = FormatarData(_entry.Data);
    }

    /// <summary>
    /// Converte "yyyy-MM-dd" para "d de MMMM de yyyy" em pt-BR.
    /// Ex: "2026-05-03" → "3 de maio de 2026"
    /// </summary>
    internal static string FormatarData( string dataStr )
    {
        // Null, empty or whitespace-only input gives an empty string rather than the raw text.
        if ( string.IsNullOrWhiteSpace( dataStr ) )
            return string.Empty;

        // The strict parse trims the input and uses invariant rules, so it behaves the same on any
        // machine. The month name comes from the pt-BR culture, so the output is Portuguese
        // whatever the system locale.
        if ( DateTime.TryParseExact( dataStr.Trim(), "yyyy-MM-dd",
                 System.Globalization.CultureInfo.InvariantCulture,
                 System.Globalization.DateTimeStyles.None, out var data ) )
        {
            return data.ToString( "d 'de' MMMM 'de' yyyy",
                new System.Globalization.CultureInfo( "pt-BR" ) );
        }

        // Fallback: tenta qualquer formato válido
        if ( DateTime.TryParse( dataStr,
                System.Globalization.CultureInfo.InvariantCulture,
                System.Globalization.DateTimeStyles.None, out var dataFallback ) )
        {
            // The looser parse reads the untrimmed string with invariant rules, which accepts
            // forms such as month/day/year with slashes. Any time part is dropped by the output
            // format.
            return dataFallback.ToString( "d 'de' MMMM 'de' yyyy",
                new System.Globalization.CultureInfo( "pt-BR" ) );
        }

        // Text that fails both parses is shown as given, so a non-empty date never leaves the
        // header blank.
        return dataStr;
    }

    // ======================================================================
    // Itens — bullet points com separadores
    // ======================================================================

    private void PreencherItens()
    {
        // An empty list adds a single placeholder line and stops here, so no rows are built.
        if ( _entry.Itens.Count == 0 )
        {
            PainelItens.Children.Add( new TextBlock
            {
                Text = "Nenhum detalhe disponível para esta versão.",
                FontFamily = new FontFamily( "Segoe UI" ),
                FontSize = 10.0,
                Foreground = new SolidColorBrush( CorSubtexto ),
                Margin = new Thickness( 16, 12, 16, 12 )
            } );
            return;
        }

        for ( int i = 0; i < _entry.Itens.Count; i++ )
        {
            var item = _entry.Itens[ i ];

            // Each item gets a fixed-height row: a 36-pixel column for the bullet and a star
            // column that takes the remaining width for the text.
            var linha = new Grid { Height = 38 };
            linha.ColumnDefinitions.Add( new ColumnDefinition { Width = new GridLength( 36 ) } );
            linha.ColumnDefinitions.Add( new ColumnDefinition { Width = new GridLength( 1, GridUnitType.Star ) } );

            // The separator sits at the top edge of every row except the first, so lines appear
            // only between items; three items give two separators.
            if ( i > 0 )
            {
                var sep = new Border
                {
                    Height = 1,
                    Background = new SolidColorBrush( CorSeparador ),
                    VerticalAlignment = VerticalAlignment.Top,
                    HorizontalAlignment = HorizontalAlignment.Stretch
                };
                // Spanning both columns makes the line run under the bullet as well as the text.
                Grid.SetColumnSpan( sep, 2 );
                linha.Children.Add( sep );
            }

            // An 8x8 square centred in the 36-pixel bullet column.
            var bullet = new Border
            {
                Width = 8,
                Height = 8,
                Background = new SolidColorBrush( CorBullet ),
                CornerRadius = new CornerRadius( 1 ),
                HorizontalAlignment = HorizontalAlignment.Center,
                VerticalAlignment = VerticalAlignment.Center
            };
            Grid.SetColumn( bullet, 0 );
            linha.Children.Add( bullet );

            // The right margin keeps wrapped text off the panel edge; the text starts right after
            // the bullet column.
            var texto = new TextBlock
            {
                Text = item,
                FontFamily = new FontFamily( "Segoe UI" ),
                FontSize = 9.5,
                Foreground = new SolidColorBrush( CorTexto ),
                TextWrapping = TextWrapping.Wrap,
                VerticalAlignment = VerticalAlignment.Center,
                Margin = new Thickness( 0, 0, 12, 0 )
            };
            Grid.SetColumn( texto, 1 );
            linha.Children.Add( texto );

            PainelItens.Children.Add( linha );
        }
    }

    // ======================================================================
    // Eventos
    // ======================================================================

    private void BtnFechar_Click( object sender, RoutedEventArgs e ) => Close();

    /// <summary>
    /// Escape and Return both close the window; other keys are ignored.
    /// </summary>
    private void Window_KeyDown( object sender, KeyEventArgs e )
    {
        if ( e.Key == Key.Escape || e.Key == Key.Return )
            Close();
    }

    // ======================================================================
    // Cores
    // ======================================================================

    private static readonly Color CorAcento = Color.FromRgb( 0x00, 0x81, 0xB3 );
    /// <summary>
    /// Palette for the generated rows and placeholder; a new brush is created from these values for
    /// each element.
    /// </summary>
    private static readonly Color CorSeparador = Color.FromRgb( 0xD7, 0xDF, 0xE9 );
    private static readonly Color CorTexto = Color.FromRgb( 0x1E, 0x2A, 0x3A );
    private static readonly Color CorSubtexto = Color.FromRgb( 0x64, 0x78, 0x8C );
    private static readonly Color CorBullet = Color.FromRgb( 0x00, 0x81, 0xB3 );
}
