/*
 * Sends the three licence calls to the API over one HttpClient built from BririLixApiOptions, and
 * turns each reply into its typed response using the web JSON defaults (camelCase names,
 * case-insensitive matching). Every call goes through LerAsync, which reads the body whatever the
 * HTTP status is. A refusal that carries a JSON body therefore yields a normal response object. A
 * body that does not deserialize becomes an InvalidOperationException, which only ConfirmAsync
 * converts into an "api_invalida" status.
 */
using System.Net.Http.Json;
using System.Text.Json;
using Microsoft.Extensions.Options;
using PainelBririLix.Application.Interfaces;
using PainelBririLix.Application.Licensing;

namespace PainelBririLix.Infrastructure.Http;

/// <summary>
/// Cliente tipado de licenças: /serial/consulta, /auth/activate e GET /confirmation.
/// O corpo JSON é lido também nas recusas (status HTTP de erro), pois é ele que diz o motivo.
/// </summary>
public sealed class LicenseApiClient : ILicenseApiClient
{
    /// <summary>
    /// Used both for sending and for reading, so request and response property names follow the
    /// same camelCase convention.
    /// </summary>
    private static readonly JsonSerializerOptions JsonOpts = new(JsonSerializerDefaults.Web);

    private readonly HttpClient _http;

    public LicenseApiClient(IOptions<BririLixApiOptions> options)
    {
        // The relative paths used below, such as "serial/consulta", resolve against whatever base
        // address CriarHttpClient sets.
        _http = options.Value.CriarHttpClient();
    }

    public async Task<ConsultaResponse> ConsultarAsync(ConsultaRequest request, CancellationToken ct = default)
    {
        using var resposta = await _http.PostAsJsonAsync("serial/consulta", request, JsonOpts, ct);
        return await LerAsync<ConsultaResponse>(resposta, ct);
    }

    public async Task<ActivationResponse> ActivateAsync(ActivationRequest request, CancellationToken ct = default)
    {
        using var resposta = await _http.PostAsJsonAsync("auth/activate", request, JsonOpts, ct);
        return await LerAsync<ActivationResponse>(resposta, ct);
    }

    public async Task<ConfirmationResponse> ConfirmAsync(ConfirmationRequest request, CancellationToken ct = default)
    {
        // Each value is escaped, so a serial or CNPJ containing '&', '/' or spaces cannot split
        // the query. For example, a serial "AB&C" is sent as "AB%26C".
        var consulta = $"confirmation?fingerprint={Uri.EscapeDataString(request.Fingerprint)}" +
                       $"&serialKey={Uri.EscapeDataString(request.SerialInstalacao)}" +
                       $"&cnpjCliente={Uri.EscapeDataString(request.Cnpj)}" +
                       $"&tipo={Uri.EscapeDataString(request.Tipo)}";
        using var resposta = await _http.GetAsync(consulta, ct);
        try
        {
            return await LerAsync<ConfirmationResponse>(resposta, ct);
        }
        catch (InvalidOperationException ex)
        {
            // Uma página HTML (ou outra resposta fora do contrato) vira o status que o LicenseService trata.
            return new ConfirmationResponse { Status = "api_invalida", Mensagem = ex.Message };
        }
    }

    private static async Task<T> LerAsync<T>(HttpResponseMessage resposta, CancellationToken ct) where T : class
    {
        // The body is read before any status check, so a 401 whose body is JSON still deserializes
        // into T.
        var corpo = await resposta.Content.ReadAsStringAsync(ct);
        try
        {
            // A body of literal "null" deserializes to null and is handled like malformed JSON
            // through the JsonException below.
            return JsonSerializer.Deserialize<T>(corpo, JsonOpts)
                ?? throw new JsonException("Corpo vazio.");
        }
        catch (JsonException)
        {
            throw new InvalidOperationException(
                $"Resposta inesperada da API de licenças (HTTP {(int)resposta.StatusCode}): {Resumo(corpo)}");
        }
    }

    /// <summary>
    /// Caps the body quoted in the error at 200 characters. A 5,000-character HTML page contributes
    /// only its first 200.
    /// </summary>
    private static string Resumo(string corpo)
        => corpo.Length > 200 ? corpo[..200] : corpo;
}
