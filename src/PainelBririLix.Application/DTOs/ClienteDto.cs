/*
 * Gathers a client's record into one serializable object: its aditivos, products, configuration
 * entries, message and panel version.
 */
using System.Text.Json.Serialization;
using System.Collections.Generic;

namespace PainelBririLix.Application.DTOs;

public sealed class ClienteDto
{
    public int IdClienteBririlix { get; set; }
    public string CnpjCliente { get; set; } = string.Empty;
    public string RazaoSocial { get; set; } = string.Empty;
    public string SituacaoCliente { get; set; } = string.Empty;
    public string Email { get; set; } = string.Empty;
    public string Senha { get; set; } = string.Empty;
    public string NumeroSerie { get; set; } = string.Empty;
    public bool ExibirDadosRelatorio { get; set; }
    public string CaminhoLogo { get; set; }
    /// <summary>
    /// Unlike the product and configuration lists, the two aditivo lists have no initializer, so
    /// they stay null unless assigned or deserialized.
    /// </summary>
    public List<AditivoDto> AditivosContratados { get; set; }
    public List<AditivoDto> AditivosNaoContratados { get; set; }
    public List<ProdutoDto> ProdutosContratados { get; set; } = new();
    public List<ProdutoDto> ProdutosNaoContratados { get; set; } = new();
    public List<ConfiguracaoDto> Configuracao { get; set; } = new();
    public MensagemDto Mensagem { get; set; }

    /// <summary>
    /// Fixes the JSON name to versaoPainel regardless of the serializer's naming policy.
    /// </summary>
    [JsonPropertyName("versaoPainel")]
    public VersaoDto VersaoPainel { get; set; }
}
