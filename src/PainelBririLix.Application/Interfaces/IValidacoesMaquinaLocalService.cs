namespace PainelBririLix.Application.Interfaces;

/// <summary>
/// Alias interno do ILocalFileService para manter compatibilidade com o serviço extraído.
/// </summary>
public interface IValidacoesMaquinaLocalService
{
    /// <summary>
    /// Exposes only the database existence check.
    /// </summary>
    bool BancoDadosExiste();
}
