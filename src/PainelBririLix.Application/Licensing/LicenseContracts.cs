/*
 * Defines the JSON request and response shapes for license lookup, activation and confirmation,
 * plus LicenseResult, which carries the outcome. Requests and responses use init-only properties,
 * so values are fixed after construction. JsonPropertyName sets wire names apart from property
 * names; for example, SerialInstalacao travels as serialKey and Cnpj as cnpjCliente. LicenseResult
 * is built through four factory methods that pair Autorizado with a TipoResultadoLicenca value,
 * and only Abrir yields an authorized result.
 */
using System.Text.Json.Serialization;
using PainelBririLix.Domain.Enums;

namespace PainelBririLix.Application.Licensing;

public sealed class ConsultaRequest
{
    [JsonPropertyName("cnpj")]
    public string Cnpj { get; init; } = string.Empty;

    [JsonPropertyName("fingerprint")]
    public string Fingerprint { get; init; } = string.Empty;
}

/// <summary>
/// Strings default to empty, so a field missing from the JSON deserializes as empty rather than
/// null.
/// </summary>
public sealed class ConsultaResponse
{
    [JsonPropertyName("existe")]
    public bool Existe { get; init; }

    [JsonPropertyName("statusSerial")]
    public string StatusSerial { get; init; } = string.Empty;

    [JsonPropertyName("serial")]
    public string Serial { get; init; } = string.Empty;
}

public sealed class ActivationRequest
{
    [JsonPropertyName("fingerprint")]
    public string Fingerprint { get; init; } = string.Empty;

    [JsonPropertyName("serialKey")]
    public string SerialInstalacao { get; init; } = string.Empty;

    [JsonPropertyName("cnpjCliente")]
    public string Cnpj { get; init; } = string.Empty;

    [JsonPropertyName("tipo")]
    public string Tipo { get; init; } = string.Empty;

    [JsonPropertyName("idPlacaMae")]
    public string PlacaMaeId { get; init; } = string.Empty;

    [JsonPropertyName("biosSerial")]
    public string BiosSerial { get; init; } = string.Empty;

    [JsonPropertyName("systemUuid")]
    public string SystemUUID { get; init; } = string.Empty;

    /// <summary>
    /// OsCaption is sent as sistemaOperacional and Rotulo as nomeInstalacao.
    /// </summary>
    [JsonPropertyName("sistemaOperacional")]
    public string OsCaption { get; init; } = string.Empty;

    [JsonPropertyName("nomeInstalacao")]
    public string Rotulo { get; init; } = string.Empty;
}

/// <summary>
/// Has no JsonPropertyName attributes, so its wire names follow the serializer's naming policy.
/// </summary>
public sealed class ActivationResponse
{
    public bool Sucesso { get; init; }
    public string Mensagem { get; init; } = string.Empty;
    public string SerialGerado { get; init; } = string.Empty;
}

public sealed class ConfirmationRequest
{
    [JsonPropertyName("fingerprint")]
    public string Fingerprint { get; init; } = string.Empty;

    [JsonPropertyName("serialKey")]
    public string SerialInstalacao { get; init; } = string.Empty;

    [JsonPropertyName("cnpjCliente")]
    public string Cnpj { get; init; } = string.Empty;

    [JsonPropertyName("tipo")]
    public string Tipo { get; init; } = string.Empty;
}

public sealed class ConfirmationResponse
{
    /// <summary>
    /// Mapped from the snake_case liberar_acesso, unlike the camelCase names elsewhere.
    /// </summary>
    [JsonPropertyName("liberar_acesso")]
    public bool LiberarAcesso { get; init; }

    [JsonPropertyName("status")]
    public string Status { get; init; } = string.Empty;

    [JsonPropertyName("mensagem")]
    public string Mensagem { get; init; } = string.Empty;
}

public sealed class LicenseResult
{
    public bool Autorizado { get; init; }
    public TipoResultadoLicenca Resultado { get; init; }
    public string Mensagem { get; init; } = string.Empty;

    /// <summary>
    /// The only factory that sets Autorizado to true; it leaves Mensagem empty.
    /// </summary>
    public static LicenseResult Abrir() => new()
    {
        Autorizado = true,
        Resultado = TipoResultadoLicenca.Abrir
    };

    /// <summary>
    /// This factory and the two below set Autorizado to false and differ only in the Resultado
    /// value they record with the message.
    /// </summary>
    public static LicenseResult Bloquear(string mensagem) => new()
    {
        Autorizado = false,
        Resultado = TipoResultadoLicenca.Bloquear,
        Mensagem = mensagem
    };

    public static LicenseResult AguardarLiberacao(string mensagem) => new()
    {
        Autorizado = false,
        Resultado = TipoResultadoLicenca.AguardarLiberacao,
        Mensagem = mensagem
    };

    public static LicenseResult Reativar(string mensagem) => new()
    {
        Autorizado = false,
        Resultado = TipoResultadoLicenca.Reativar,
        Mensagem = mensagem
    };
}
