namespace PainelBririLix.Infrastructure.Local
{
    /// <summary>
    /// Acesso ao sistema de arquivos usado por LocalFileService.
    /// </summary>
    public interface IArquivoSistema
    {
        bool Existe(string caminho);
    }
}
