/*
 * Holds the current installation's product name, code, serial, path and serial-check flag as
 * mutable properties that Limpar can reset together.
 */
namespace PainelBririLix.Application.Session;

/// <summary>
/// Instalação corrente do perfil ativo.
/// </summary>
public sealed class InstalacaoContexto
{
    public string NomeProduto        { get; set; } = string.Empty;
    public string CodigoProduto      { get; set; } = string.Empty;
    public string SerialInstalacao   { get; set; } = string.Empty;
    public string CaminhoInstalacao  { get; set; } = string.Empty;
    public bool   ValidaSerial       { get; set; }

    /// <summary>
    /// Restores every property to its initial value, empty strings and false. This lets one
    /// long-lived instance be reused between profiles instead of being replaced.
    /// </summary>
    public void Limpar()
    {
        NomeProduto = string.Empty;
        CodigoProduto = string.Empty;
        SerialInstalacao = string.Empty;
        CaminhoInstalacao = string.Empty;
        ValidaSerial = false;
    }
}
