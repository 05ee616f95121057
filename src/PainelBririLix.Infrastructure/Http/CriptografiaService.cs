using System.Security.Cryptography;
using System.Text;
using PainelBririLix.Application.Interfaces;

namespace PainelBririLix.Infrastructure.Http;

/// <summary>
/// Token da API e criptografia da senha lembrada.
/// </summary>
public sealed class CriptografiaService : ICriptografiaService
{
    /// <summary>
    /// SHA-256 (hex minúsculo) do texto UTF-8 "{cnpj}|{produto}"; a API e o painel WinForms
    /// (CriptografiaService.EncryptedDadosCliente) calculam o mesmo valor.
    /// </summary>
    public string GerarToken(string cnpj, string produto)
        => Convert.ToHexStringLower(SHA256.HashData(Encoding.UTF8.GetBytes($"{cnpj}|{produto}")));

    /// <summary>
    /// AES-256 (IV aleatório à frente do texto cifrado, em Base64) com chave derivada da máquina e
    /// do usuário, de modo que o texto só volta a ser lido onde foi gravado.
    /// </summary>
    public string Criptografar(string texto)
    {
        using var aes = Aes.Create();
        aes.Key = Chave();
        var cifrado = aes.EncryptCbc(Encoding.UTF8.GetBytes(texto ?? string.Empty), aes.IV);
        return Convert.ToBase64String([.. aes.IV, .. cifrado]);
    }

    /// <summary>
    /// Texto vazio quando o valor não é um texto cifrado por esta máquina e usuário.
    /// </summary>
    public string Descriptografar(string textoCriptografado)
    {
        if (string.IsNullOrEmpty(textoCriptografado)) return string.Empty;
        try
        {
            var dados = Convert.FromBase64String(textoCriptografado);
            using var aes = Aes.Create();
            aes.Key = Chave();
            return Encoding.UTF8.GetString(aes.DecryptCbc(dados.AsSpan(16), dados.AsSpan(0, 16)));
        }
        catch (Exception ex) when (ex is FormatException or CryptographicException or ArgumentException)
        {
            return string.Empty;
        }
    }

    private static byte[] Chave()
        => SHA256.HashData(Encoding.UTF8.GetBytes($"PainelBririLix|{Environment.MachineName}|{Environment.UserName}"));
}
