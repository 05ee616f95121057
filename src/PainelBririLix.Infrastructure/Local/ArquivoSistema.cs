namespace PainelBririLix.Infrastructure.Local
{
    /// <summary>
    /// Implementa IArquivoSistema usando o filesystem real (File.Exists).
    /// </summary>
    public sealed class ArquivoSistema : IArquivoSistema
    {
        /// <summary>
        /// Returns false rather than throwing for null, empty, invalid or inaccessible paths.
        /// </summary>
        public bool Existe(string caminho) => File.Exists(caminho);
    }
}
