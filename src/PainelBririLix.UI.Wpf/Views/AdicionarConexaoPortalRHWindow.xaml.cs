/*
 * Lets the user edit the origin and destination PostgreSQL connections for the Portal RH and saves
 * them through IConexaoService. The constructor reads both saved connections and fills two
 * matching panels of fields. Each panel has its own test, which connects with the typed values,
 * lists the server's non-template databases into that panel's combo box and shows a green or red
 * status line. Saving builds one DTO per panel and hands both to the service together, then closes
 * with DialogResult true; Escape or Cancel closes with false.
 */
using System.Windows;
using System.Windows.Input;
using Npgsql;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Services;

namespace PainelBririLix.UI.Wpf.Views;

public partial class AdicionarConexaoPortalRHWindow : Window
{
    /// <summary>
    /// Gives the saved connections at construction and saves both of them together in OnSalvar.
    /// </summary>
    private readonly IConexaoService _conexaoService;

    public AdicionarConexaoPortalRHWindow(IConexaoService conexaoService)
    {
        _conexaoService = conexaoService;
        InitializeComponent();

        // This read comes after InitializeComponent because PopularPainel writes into the named
        // controls that InitializeComponent creates.
        var (origem, destino) = _conexaoService.LerPortalRH();

        PopularPainel(origem, OrServidorBox, OrPortaBox, OrUsuarioBox, OrSenhaBox, OrBancoDadosBox);
        PopularPainel(destino, DsServidorBox, DsPortaBox, DsUsuarioBox, DsSenhaBox, DsBancoDadosBox);

        // Lets the window be dragged on any left-button press that reaches it; DragMove is called
        // only while the button is down.
        MouseLeftButtonDown += (_, e) =>
        {
            if (e.ButtonState == MouseButtonState.Pressed)
                DragMove();
        };
    }

    /// <summary>
    /// TestarAsync catches its own exceptions and reports them in the panel's status text, so this
    /// async void handler does not let them escape.
    /// </summary>
    private async void OnTestarOrigem(object sender, RoutedEventArgs e)
        => await TestarAsync(OrServidorBox.Text, OrPortaBox.Text, OrUsuarioBox.Text, OrSenhaBox.Password, OrBancoDadosBox, OrStatusText);

    private async void OnTestarDestino(object sender, RoutedEventArgs e)
        => await TestarAsync(DsServidorBox.Text, DsPortaBox.Text, DsUsuarioBox.Text, DsSenhaBox.Password, DsBancoDadosBox, DsStatusText);

    private void OnSalvar(object sender, RoutedEventArgs e)
    {
        ErroBorder.Visibility = Visibility.Collapsed;

        // Only the two servers are required; port, user, password and database may be empty and
        // are saved as they are.
        if (string.IsNullOrWhiteSpace(OrServidorBox.Text) || string.IsNullOrWhiteSpace(DsServidorBox.Text))
        {
            ExibirErro("Informe o servidor de ORIGEM e DESTINO.");
            return;
        }

        try
        {
            // Text fields are trimmed, but the password is kept exactly as typed.
            var origem = new ConexaoPortalRHDto
            {
                Servidor = OrServidorBox.Text.Trim(),
                Porta = OrPortaBox.Text.Trim(),
                Usuario = OrUsuarioBox.Text.Trim(),
                Senha = OrSenhaBox.Password,
                BancoDados = OrBancoDadosBox.Text.Trim(),
            };

            var destino = new ConexaoPortalRHDto
            {
                Servidor = DsServidorBox.Text.Trim(),
                Porta = DsPortaBox.Text.Trim(),
                Usuario = DsUsuarioBox.Text.Trim(),
                Senha = DsSenhaBox.Password,
                BancoDados = DsBancoDadosBox.Text.Trim(),
            };

            // If saving throws, DialogResult is not set, so the dialog stays open and shows the
            // message.
            _conexaoService.SalvarPortalRH(origem, destino);

            DialogResult = true;
        }
        catch (Exception ex)
        {
            ExibirErro($"Erro ao salvar: {ex.Message}");
        }
    }

    private void OnCancelar(object sender, RoutedEventArgs e)
        => DialogResult = false;

    protected override void OnKeyDown(KeyEventArgs e)
    {
        // Escape closes the dialog the same way as Cancel.
        if (e.Key == Key.Escape)
        {
            DialogResult = false;
            e.Handled = true;
        }
        base.OnKeyDown(e);
    }

    // ----------------------------------------------------------------
    // Testar conexão + carregar bancos
    // ----------------------------------------------------------------
    private static async Task TestarAsync(
        string servidor, string portaText,
        string usuario, string senha,
        System.Windows.Controls.ComboBox bancoDadosBox,
        System.Windows.Controls.TextBlock statusText)
    {
        // Hides any earlier result so an old status does not stay visible during the new attempt.
        statusText.Visibility = Visibility.Collapsed;

        try
        {
            // A blank or non-numeric port falls back to 5432. For example, "abc" gives 5432 and
            // "5433" gives 5433.
            int porta = int.TryParse(portaText, out int portaInformada) ? portaInformada : 5432;

            // The test always connects to the postgres database, not to the one chosen in the
            // combo box; Timeout is in seconds.
            var builder = new NpgsqlConnectionStringBuilder
            {
                Host = servidor.Trim(),
                Port = porta,
                Username = usuario.Trim(),
                Password = senha,
                Database = "postgres",
                Timeout = 10
            };

            var bancos = await ListarBancosAsync(builder.ConnectionString);

            // Clearing drops the single saved name that PopularPainel added, so after a test the
            // list holds only what the server returned; the selected name is kept to reselect it.
            var selecionado = bancoDadosBox.SelectedItem as string;
            bancoDadosBox.Items.Clear();
            foreach (var b in bancos)
                bancoDadosBox.Items.Add(b);

            // With zero databases the combo keeps its previous enabled state and is left empty,
            // yet the status still reports success. Otherwise the previous selection stays when
            // the server lists it, else the first database is selected.
            if (bancoDadosBox.Items.Count > 0)
            {
                bancoDadosBox.IsEnabled = true;
                // IndexOf returns -1 when the old name is missing or there was none, and Math.Max
                // turns that into 0. For example, "rh" in [app, rh] gives index 1, and "x" gives
                // index 0.
                bancoDadosBox.SelectedIndex = Math.Max(0, bancos.IndexOf(selecionado ?? string.Empty));
            }

            ExibirStatus(statusText, "Conexão OK.", true);
        }
        catch (Exception ex)
        {
            // The combo box is cleared only after the list arrives, so a failed connection leaves
            // its items as they were.
            ExibirStatus(statusText, $"Falha: {ex.Message}", false);
        }
    }

    /// <summary>
    /// Reads every non-template database name in alphabetical order; the reader, command and
    /// connection are disposed whether the method returns or throws.
    /// </summary>
    private static async Task<List<string>> ListarBancosAsync(string connectionString)
    {
        await using var conn = new NpgsqlConnection(connectionString);
        await conn.OpenAsync();

        await using var cmd = conn.CreateCommand();
        cmd.CommandText = "SELECT datname FROM pg_database WHERE datistemplate = false ORDER BY datname";

        await using var reader = await cmd.ExecuteReaderAsync();
        var bancos = new List<string>();
        while (await reader.ReadAsync())
            bancos.Add(reader.GetString(0));

        return bancos;
    }

    // ----------------------------------------------------------------
    // Helpers
    // ----------------------------------------------------------------
    private static void ExibirStatus(System.Windows.Controls.TextBlock tb, string msg, bool sucesso)
    {
        tb.Text = msg;
        tb.Foreground = sucesso
            ? System.Windows.Media.Brushes.Green
            : System.Windows.Media.Brushes.Red;
        tb.Visibility = Visibility.Visible;
    }

    /// <summary>
    /// Fills one panel from a saved DTO. The combo box gets only the saved database name, so the
    /// full list appears only after a test.
    /// </summary>
    private static void PopularPainel(
        ConexaoPortalRHDto dto,
        System.Windows.Controls.TextBox servidor,
        System.Windows.Controls.TextBox porta,
        System.Windows.Controls.TextBox usuario,
        System.Windows.Controls.PasswordBox senha,
        System.Windows.Controls.ComboBox bancoDados)
    {
        servidor.Text = dto.Servidor;
        porta.Text = dto.Porta;
        usuario.Text = dto.Usuario;
        senha.Password = dto.Senha;

        // With no saved database, the combo box keeps its initial state until a test fills and
        // enables it.
        if (!string.IsNullOrEmpty(dto.BancoDados))
        {
            bancoDados.Items.Add(dto.BancoDados);
            bancoDados.SelectedIndex = 0;
            bancoDados.IsEnabled = true;
        }
    }

    /// <summary>
    /// Shows a form-level error; OnSalvar hides it again at the start of each save.
    /// </summary>
    private void ExibirErro(string mensagem)
    {
        ErroText.Text = mensagem;
        ErroBorder.Visibility = Visibility.Visible;
    }
}
