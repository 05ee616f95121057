/*
 * Describes one product: its links, installation state, contract situation and installation
 * details. String members default to empty rather than null.
 */
using System.Text.Json.Serialization;

namespace PainelBririLix.Application.DTOs;

public sealed class ProdutoDto
{
    public string CodigoProduto { get; set; } = string.Empty;
    public string Nome { get; set; } = string.Empty;
    public string Logo { get; set; } = string.Empty;

    /// <summary>
    /// Serialized as situacao instead of the property name.
    /// </summary>
    [JsonPropertyName("situacao")]
    public string SituacaoProduto { get; set; } = string.Empty;
    public string LinkDownload { get; set; } = string.Empty;
    public string LinkInformativo { get; set; } = string.Empty;
    /// <summary>
    /// Nullable ints and the nullable bool keep a missing value apart from zero or false.
    /// </summary>
    public int? Instalado { get; set; }
    public string MesCancelamento { get; set; } = string.Empty;
    public string SerialKey { get; set; } = string.Empty;
    public string SituacaoContrato { get; set; } = string.Empty;
    public int? QuantidadeEmpresas { get; set; }
    public string CaminhoInstalacao { get; set; } = string.Empty;
    public string CaminhoLogo { get; set; } = string.Empty;
    public bool? MostrarPainel { get; set; }
}
