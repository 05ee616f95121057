/*
 * Plain data holder for one aditivo entry. Every property is settable and starts as null, with no
 * defaults or validation.
 */
namespace PainelBririLix.Application.DTOs;

public sealed class AditivoDto
{
    public int? IdAditivo { get; set; }
    public string MenuKey { get; set; }
    public string NomeAditivo { get; set; }
    public string Produto { get; set; }
    public string Situacao { get; set; }
    public string CodigoProduto { get; set; }
    public string SituacaoContrato { get; set; }
    public string MesCancelamento { get; set; }
}
