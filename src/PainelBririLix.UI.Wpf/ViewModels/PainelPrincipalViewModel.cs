using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using PainelBririLix.UI.Wpf.ViewModels.Painel;

namespace PainelBririLix.UI.Wpf.ViewModels;

/// <summary>
/// Painel principal: cada comando Navegar… troca a seção exibida em <see cref="ConteudoAtual"/>,
/// cuja view vem do DataTemplate de PainelPrincipalView.
/// </summary>
public sealed partial class PainelPrincipalViewModel : ObservableObject
{
    private readonly ClienteInfoViewModel _clienteInfo;
    private readonly ProdutosViewModel _produtos;
    private readonly WorkstationViewModel _workstations;
    private readonly AvisosViewModel _avisos;

    [ObservableProperty]
    private ObservableObject? _conteudoAtual;

    public PainelPrincipalViewModel(
        ClienteInfoViewModel clienteInfo,
        ProdutosViewModel produtos,
        WorkstationViewModel workstations,
        AvisosViewModel avisos)
    {
        _clienteInfo = clienteInfo;
        _produtos = produtos;
        _workstations = workstations;
        _avisos = avisos;
    }

    /// <summary>
    /// O painel abre na seção do cliente.
    /// </summary>
    public Task InicializarAsync()
    {
        NavegarClienteInfo();
        return Task.CompletedTask;
    }

    [RelayCommand]
    private void NavegarClienteInfo() => ConteudoAtual = _clienteInfo;

    [RelayCommand]
    private void NavegarProdutos() => ConteudoAtual = _produtos;

    [RelayCommand]
    private void NavegarWorkstations() => ConteudoAtual = _workstations;

    [RelayCommand]
    private void NavegarAvisos() => ConteudoAtual = _avisos;
}
