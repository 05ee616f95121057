/*
 * Links a serial key to a product name, status and contract situation.
 */
namespace PainelBririLix.Application.DTOs;

public sealed class ProdutoSerialDto
{
    public string SerialKey { get; set; }
    public string Nome { get; set; }
    public string Status { get; set; }
    public string SituacaoContrato { get; set; }
}
