namespace PainelBririLix.Application.Interfaces;

/// <summary>
/// Serviço de criptografia genérico.
/// Responsabilidade: criptografar/descriptografar dados sensíveis.
/// </summary>
public interface ICriptografiaService
{
    /// <summary>
    /// Gera token a partir do CNPJ e do produto.
    /// </summary>
    string GerarToken(string cnpj, string produto);
    
    /// <summary>
    /// Criptografa um texto.
    /// </summary>
    string Criptografar(string texto);
    
    /// <summary>
    /// Descriptografa um texto.
    /// </summary>
    string Descriptografar(string textoCriptografado);
}
