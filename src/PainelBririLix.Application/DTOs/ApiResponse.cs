/*
 * Pairs a success flag with one text field, which holds the content when built by Ok and the
 * failure reason when built by Falha.
 */
namespace PainelBririLix.Application.DTOs;

public sealed record ApiResponse(bool Sucesso, string Conteudo)
{
    public static ApiResponse Ok(string conteudo) => new(true, conteudo);
    public static ApiResponse Falha(string motivo) => new(false, motivo);
}
