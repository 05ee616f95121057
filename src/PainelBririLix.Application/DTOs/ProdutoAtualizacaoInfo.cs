/*
 * Gathers what a product download and install needs. The five required members must be set in the
 * object initializer, or compilation fails.
 */
namespace PainelBririLix.Application.DTOs;

/// <summary>Dados necessários para baixar e instalar um produto.</summary>
public class ProdutoAtualizacaoInfo
{
    public required ProdutoDto Produto         { get; set; }
    public required string UrlDownload         { get; set; }
    public required string ArquivoDownload     { get; set; }
    public required string DiretorioExtracao   { get; set; }
    public required string Executavel          { get; set; }
    public bool NoBkp    { get; set; }
    public bool NoVacuum { get; set; }
    /// <summary>
    /// Optional, and null when no database connection is supplied.
    /// </summary>
    public ConexaoDto? Conexao { get; set; }
}
