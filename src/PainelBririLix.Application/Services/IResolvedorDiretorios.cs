/*
 * Exposes the resolved directories and database path as read-only properties, plus methods that
 * turn an installation path into an extraction folder or an absolute path.
 */
using PainelBririLix.Application.DTOs;

namespace PainelBririLix.Application.Services;

public interface IResolvedorDiretorios
{
    string RaizServidor    { get; }
    string DiretorioPainel { get; }
    string DiretorioDownloads { get; }
    string DiretorioBuddyWin  { get; }
    string DiretorioBuddyWeb  { get; }
    string CaminhoBancoDados  { get; }

    string ResolverPastaExtracao(string caminhoInstalacao);
    string ResolverCaminhoAbsoluto(string caminho);
    /// <summary>
    /// Takes the contracted products as an argument instead of reading them itself.
    /// </summary>
    string MapeaOCaminhoDoExecutavel(string codigoProduto, IEnumerable<ProdutoDto> produtosContratados);
}
