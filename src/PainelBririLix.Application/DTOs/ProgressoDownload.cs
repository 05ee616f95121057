namespace PainelBririLix.Application.DTOs;

/// <summary>Progresso de uma download/extração de produto.</summary>
public class ProgressoDownload
{
}
