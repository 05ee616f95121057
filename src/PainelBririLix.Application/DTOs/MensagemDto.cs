/*
 * Pairs an error text with a department; both start as null.
 */
namespace PainelBririLix.Application.DTOs;

public sealed class MensagemDto
{
    public string Erro { get; set; }
    public string Departamento { get; set; }
}
