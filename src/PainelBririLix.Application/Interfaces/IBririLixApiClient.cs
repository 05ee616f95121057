using PainelBririLix.Application.DTOs;

namespace PainelBririLix.Application.Interfaces;

/// <summary>
/// Calls to the BririLix API take a pre-serialized JSON payload and return the raw ApiResponse, so
/// building and parsing the body is left to the caller.
/// </summary>
public interface IBririLixApiClient
{
    /// <summary>
    /// Each method maps to one API operation and accepts a token that can cancel the request.
    /// </summary>
    Task<ApiResponse> AutenticarAsync(string jsonPayload, CancellationToken ct = default);
    Task<ApiResponse> AutenticarDiaAsync(string jsonPayload, CancellationToken ct = default);
    Task<ApiResponse> AutenticarSerialInstalacaoAsync(string jsonPayload, CancellationToken ct = default);
    Task<ApiResponse> ConsultarMaquinaAsync(string jsonPayload, CancellationToken ct = default);
    Task<ApiResponse> ValidarSerialAcessoAsync(string jsonPayload, CancellationToken ct = default);
    Task<ApiResponse> AtivarWorkstationServidorAsync(string jsonPayload, CancellationToken ct = default);
    Task<ApiResponse> ResetarSenhaAsync(string jsonPayload, CancellationToken ct = default);
}
