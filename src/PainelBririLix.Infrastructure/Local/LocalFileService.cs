/*
 * Answers questions about the local installation by joining paths from the directory resolver with
 * existence checks through the file-system abstraction. The session's client supplies contracted
 * products for executable mapping. BancoDadosExiste reuses VerificarBancoDados so both always
 * agree.
 */
using PainelBririLix.Application.Interfaces;
using PainelBririLix.Application.Services;
using PainelBririLix.Application.Session;

namespace PainelBririLix.Infrastructure.Local
{
    /// <summary>
    /// Implementacao concreta de <see cref="ILocalFileService"/> usando IArquivoSistema.
    /// </summary>
    public sealed class LocalFileService : ILocalFileService
    {
        private readonly IResolvedorDiretorios _diretorios;
        private readonly IArquivoSistema _fs;
        private readonly SessaoUsuario _sessao;

        public LocalFileService(
            IResolvedorDiretorios diretorios,
            IArquivoSistema fs,
            SessaoUsuario sessao)
        {
            ArgumentNullException.ThrowIfNull(diretorios);
            ArgumentNullException.ThrowIfNull(fs);
            ArgumentNullException.ThrowIfNull(sessao);
            _diretorios = diretorios;
            _fs = fs;
            _sessao = sessao;
        }

        public bool BancoDadosExiste() => VerificarBancoDados().ExisteBanco;

        public (bool ExisteBanco, string CaminhoEncontrado) VerificarBancoDados()
        {
            string caminhoBanco = _diretorios.CaminhoBancoDados;
            // When the database file is absent, an empty string is returned instead of null, so
            // callers can read CaminhoEncontrado without a null check.
            return _fs.Existe(caminhoBanco) ? (true, caminhoBanco) : (false, string.Empty);
        }

        public bool ProdutoInstaladoNoDiretorio(string nomeProduto)
        {
            // The trimmed name serves as both folder and executable name, e.g. " Foo " gives
            // DiretorioBuddyWin/Foo/Foo.exe. A null name throws here.
            string nome = nomeProduto.Trim();
            string caminho = Path.Combine(_diretorios.DiretorioBuddyWin, nome, nome + ".exe");
            return _fs.Existe(caminho);
        }

        /// <summary>
        /// With no client in the session, an empty product list is passed rather than null.
        /// </summary>
        public string MapearCaminhoExecutavel(string codigoProduto)
            => _diretorios.MapeaOCaminhoDoExecutavel(codigoProduto, _sessao.Cliente?.ProdutosContratados ?? []);
    }
}
