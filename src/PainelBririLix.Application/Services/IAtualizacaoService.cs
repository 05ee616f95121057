/*
 * Declares the update steps: status checks, resolving a product's download URL and extraction
 * folder, downloading a file with optional progress, closing BuddyWin processes, writing agent
 * configuration, running the product silently and copying the SQLite DLLs.
 */
using PainelBririLix.Application.DTOs;
using PainelBririLix.Domain.Entities;
using PainelBririLix.Domain.Enums;

namespace PainelBririLix.Application.Services;

public interface IAtualizacaoService
{
    // ─── Status ──────────────────────────────────────────────
    Task<bool> AtualizacaoEmAndamentoAsync(CancellationToken ct = default);
    Task<bool> HaConexoesConfiguradasAsync(CancellationToken ct = default);

    // ─── Download ────────────────────────────────────────────
    Task<(string Url, string DiretorioExtracao)> ResolverUrlDownloadAsync(
        string nomeProduto, string? caminhoInstalacao, CancellationToken ct = default);

    /// <summary>
    /// A synchronous check by product name alone, with no path argument, unlike
    /// ResolverUrlDownloadAsync.
    /// </summary>
    bool EhProdutoTratamentoEspecial(string nomeProduto);

    /// <summary>
    /// progresso may be null, and progress is reported as int values.
    /// </summary>
    Task BaixarArquivoAsync(
        string url,
        string arquivoDestino,
        IProgress<int>? progresso,
        CancellationToken ct = default);

    // ─── Instalação ──────────────────────────────────────────
    void FecharProcessosBuddyWin(
        IEnumerable<string> nomesExe,
        string diretorioBuddyWin);

    /// <summary>
    /// conexao may be null, so a caller without a connection can still call this.
    /// </summary>
    void GravarConfigAgente(
        string diretorioExtracao,
        ConexaoDto? conexao);

    /// <summary>Ponto de entrada único: executa o produto em modo silencioso, sem BKP/VACUUM quando pedido.</summary>
    Task ChamarBuddyWinSilenciosoAsync(
        string executavel,
        bool noBkp,
        bool noVacuum,
        CancellationToken ct = default);

    /// <summary>
    /// Synchronous, and takes only the destination directory.
    /// </summary>
    void CopiarDllsSQLite(string diretorioDestino);
}
