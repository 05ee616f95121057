/*
 * Describes an available panel version. Only Versao is non-nullable and defaults to empty; the
 * other members may be null.
 */
namespace PainelBririLix.Application.DTOs;

public sealed class VersaoDto
{
    public string Versao { get; set; } = string.Empty;
    public string? Detalhes { get; set; }
    public string? TipoAtualizacao { get; set; }
    public string? UrlPacote { get; set; }
    public string? Uuid { get; set; }
    public string? DataUltimaAtualizacao { get; set; }
    public int? ExibirRelease { get; set; }
}
