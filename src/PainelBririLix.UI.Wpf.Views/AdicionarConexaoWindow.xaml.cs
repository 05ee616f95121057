/*
 * Dialog that edits one connection's fields and saves them through IConexaoService. The
 * constructor fills the boxes from the given ConexaoDto, or from a new one. OnSalvar builds a
 * fresh DTO from the boxes and keeps the original Id and TipoConexao.
 */
using System.Windows;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Services;

namespace PainelBririLix.UI.Wpf.Views;

/// <summary>
/// Inclui (conexao null) ou edita uma conexão de banco e a grava por
/// <see cref="IConexaoService.SalvarAsync"/>. ShowDialog devolve true quando gravou.
/// </summary>
public partial class AdicionarConexaoWindow : Window
{
    private readonly IConexaoService _conexaoService;
    private readonly ConexaoDto _conexao;

    public AdicionarConexaoWindow(IConexaoService conexaoService, ConexaoDto? conexao)
    {
        _conexaoService = conexaoService;
        // With no connection passed, a new ConexaoDto supplies the starting field values and the
        // Id and TipoConexao that OnSalvar later copies.
        _conexao = conexao ?? new ConexaoDto();
        InitializeComponent();

        DescricaoBox.Text = _conexao.Descricao;
        ServidorBox.Text = _conexao.Servidor;
        PortaBox.Text = _conexao.Porta;
        UsuarioBox.Text = _conexao.Usuario;
        SenhaBox.Password = _conexao.Senha;
        BancoDadosBox.Text = _conexao.BancoDados;
    }

    /// <summary>
    /// Only the server is required. Every other field is trimmed (the password is kept exactly as
    /// typed) and may be empty.
    /// </summary>
    private async void OnSalvar(object sender, RoutedEventArgs e)
    {
        ErroBorder.Visibility = Visibility.Collapsed;

        if (string.IsNullOrWhiteSpace(ServidorBox.Text))
        {
            ExibirErro("Informe o servidor.");
            return;
        }

        try
        {
            // Id 0 makes SalvarAsync insert; the id of an existing row makes it update that row.
            var dto = new ConexaoDto
            {
                Id = _conexao.Id,
                TipoConexao = _conexao.TipoConexao,
                Descricao = DescricaoBox.Text.Trim(),
                Servidor = ServidorBox.Text.Trim(),
                Porta = PortaBox.Text.Trim(),
                Usuario = UsuarioBox.Text.Trim(),
                Senha = SenhaBox.Password,
                BancoDados = BancoDadosBox.Text.Trim(),
            };

            await _conexaoService.SalvarAsync(dto);
            // Setting DialogResult closes the window and makes ShowDialog return true. It is
            // reached only after SalvarAsync completes without throwing.
            DialogResult = true;
        }
        catch (Exception ex)
        {
            // Any exception from SalvarAsync leaves the window open with the message shown, so the
            // user can correct the fields and save again.
            ExibirErro($"Erro ao salvar: {ex.Message}");
        }
    }

    private void ExibirErro(string mensagem)
    {
        ErroText.Text = mensagem;
        ErroBorder.Visibility = Visibility.Visible;
    }
}
