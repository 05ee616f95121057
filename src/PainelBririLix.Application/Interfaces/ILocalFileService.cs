namespace PainelBririLix.Application.Interfaces;

/// <summary>
/// Serviço de operações em arquivos locais.
/// Responsabilidade: verificar existência de banco de dados, arquivos executáveis, etc.
/// </summary>
public interface ILocalFileService
{
    /// <summary>
    /// Verifica se o banco de dados SQLite existe.
    /// </summary>
    bool BancoDadosExiste();
    
    /// <summary>
    /// Verifica se o banco de dados existe e devolve o caminho onde foi encontrado.
    /// </summary>
    (bool ExisteBanco, string CaminhoEncontrado) VerificarBancoDados();
    
    /// <summary>
    /// Verifica se um produto está instalado no diretório.
    /// </summary>
    bool ProdutoInstaladoNoDiretorio(string nomeProduto);
    
    /// <summary>
    /// Mapeia o caminho do executável de um produto.
    /// </summary>
    string MapearCaminhoExecutavel(string codigoProduto);
}
