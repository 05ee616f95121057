/*
 * Lists the stored database connections in a grid and lets the user add, edit or remove them
 * through the injected connection service. CarregarAsync is the single refresh path: it runs when
 * the window loads, after an add or edit dialog returns true, and after a successful delete.
 * Failures from the service are caught and shown in an inline error panel instead of escaping the
 * async handlers.
 */
using System.Windows;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Services;

namespace PainelBririLix.UI.Wpf.Views;

public partial class ConexaoBancoWindow : Window
{
    private readonly IConexaoService _conexaoService;

    public ConexaoBancoWindow(IConexaoService conexaoService)
    {
        _conexaoService = conexaoService;
        InitializeComponent();
        // Errors are caught inside CarregarAsync, so the async lambda here does not let an
        // exception escape.
        Loaded += async (_, _) => await CarregarAsync();
        // DragMove is only valid while the left button is held, so the state check keeps it from
        // being called in any other state.
        MouseLeftButtonDown += (_, e) => { if (e.ButtonState == System.Windows.Input.MouseButtonState.Pressed) DragMove(); };
    }

    private async Task CarregarAsync()
    {
        // Hides any error left from a previous action before the grid is reloaded.
        ErroBorder.Visibility = Visibility.Collapsed;
        try
        {
            var conexoes = await _conexaoService.ListarAsync();
            ConexoesGrid.ItemsSource = conexoes;
        }
        catch (Exception ex)
        {
            ExibirErro($"Erro ao carregar conexões: {ex.Message}");
        }
    }

    private async void OnAdicionar(object sender, RoutedEventArgs e)
    {
        // A null connection opens the dialog for a new entry, whereas the double-click handler
        // passes the selected row.
        var w = new AdicionarConexaoWindow(_conexaoService, null) { Owner = this };
        if (w.ShowDialog() == true)
            await CarregarAsync();
    }

    private async void OnGridDoubleClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
    {
        // A double-click with no row selected, or on an item that is not a ConexaoDto, does
        // nothing.
        if (ConexoesGrid.SelectedItem is not ConexaoDto dto) return;

        var w = new AdicionarConexaoWindow(_conexaoService, dto) { Owner = this };
        if (w.ShowDialog() == true)
            await CarregarAsync();
    }

    private async void OnRemover(object sender, RoutedEventArgs e)
    {
        if (ConexoesGrid.SelectedItem is not ConexaoDto dto) return;

        var resposta = GDMessageBox.Show(this,
            $"Remover a conexão '{dto.Descricao}'?",
            "Confirmar Exclusão",
            MessageBoxButton.YesNo,
            MessageBoxImage.Question);

        // Any answer other than Yes, including closing the box, cancels the delete.
        if (resposta != MessageBoxResult.Yes) return;

        try
        {
            await _conexaoService.ExcluirAsync(dto.Id);
            await CarregarAsync();
        }
        catch (Exception ex)
        {
            ExibirErro($"Erro ao remover: {ex.Message}");
        }
    }

    private void OnFechar(object sender, RoutedEventArgs e)
        => Close();

    protected override void OnKeyDown(System.Windows.Input.KeyEventArgs e)
    {
        if (e.Key == System.Windows.Input.Key.Escape)
        {
            Close();
            e.Handled = true;
        }
        // The base handler still runs after Escape, even though the key is marked handled.
        base.OnKeyDown(e);
    }

    private void ExibirErro(string msg)
    {
        ErroText.Text = msg;
        ErroBorder.Visibility = Visibility.Visible;
    }
}
