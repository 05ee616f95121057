using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace PainelBririLix.Application.DTOs;

/// <summary>
/// Linha da janela de selecao de empresas, marcada ou nao para a
/// sincronizacao.
/// </summary>
public sealed class EmpresaSelecionavelDto : INotifyPropertyChanged
{
    private bool _selecionada;

    public int Exercicio { get; set; }
    public string Empresa { get; set; } = string.Empty;
    public string RazaoSocial { get; set; } = string.Empty;

    public bool Selecionada
    {
        get => _selecionada;
        set
        {
            // Skipping equal values keeps PropertyChanged from firing when the checkbox is set to
            // the state it already has.
            if (_selecionada == value) return;
            _selecionada = value;
            OnPropertyChanged();
        }
    }

    /// <summary>
    /// Texto amigavel da linha: codigo + razao social concatenados (o campo
    /// <c>empresa</c> pode vir em branco, nesse caso exibe so a razao social).
    /// </summary>
    public string Rotulo => (Empresa + " " + RazaoSocial).Trim();

    public event PropertyChangedEventHandler? PropertyChanged;

    /// <summary>
    /// CallerMemberName fills in the calling property's name, so Selecionada raises the event under
    /// its own name.
    /// </summary>
    private void OnPropertyChanged([CallerMemberName] string? nome = null) =>
        PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nome));
}
