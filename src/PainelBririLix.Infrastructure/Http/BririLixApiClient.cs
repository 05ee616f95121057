using System.Text;
using Microsoft.Extensions.Options;
using PainelBririLix.Application.DTOs;
using PainelBririLix.Application.Interfaces;

namespace PainelBririLix.Infrastructure.Http;

/// <summary>
/// Cliente da API BririLix: cada operação envia o JSON recebido por POST e devolve o corpo da
/// resposta, em <see cref="ApiResponse.Ok"/> no sucesso ou em <see cref="ApiResponse.Falha"/> na recusa.
/// </summary>
public sealed class BririLixApiClient : IBririLixApiClient
{
    /// <summary>
    /// Texto que o login procura para tratar a falha como erro de conexão.
    /// </summary>
    private const string ServidorNaoEncontrado =
        "Servidor de autenticação não encontrado, verifique sua conexão com a internet ou entre em contato com o suporte BririLix";

    private readonly HttpClient _http;

    public BririLixApiClient(IOptions<BririLixApiOptions> options)
    {
        _http = options.Value.CriarHttpClient();
    }

    public Task<ApiResponse> AutenticarAsync(string jsonPayload, CancellationToken ct = default)
        => PostAsync("auth", jsonPayload, ct);

    public Task<ApiResponse> AutenticarDiaAsync(string jsonPayload, CancellationToken ct = default)
        => PostAsync("authDia", jsonPayload, ct);

    public Task<ApiResponse> AutenticarSerialInstalacaoAsync(string jsonPayload, CancellationToken ct = default)
        => PostAsync("serial/autentica", jsonPayload, ct);

    public Task<ApiResponse> ConsultarMaquinaAsync(string jsonPayload, CancellationToken ct = default)
        => PostAsync("maquina/consulta", jsonPayload, ct);

    public Task<ApiResponse> ValidarSerialAcessoAsync(string jsonPayload, CancellationToken ct = default)
        => PostAsync("serial/acesso", jsonPayload, ct);

    public Task<ApiResponse> AtivarWorkstationServidorAsync(string jsonPayload, CancellationToken ct = default)
        => PostAsync("auth/ativarServidor", jsonPayload, ct);

    public Task<ApiResponse> ResetarSenhaAsync(string jsonPayload, CancellationToken ct = default)
        => PostAsync("auth/resetSenha", jsonPayload, ct);

    private async Task<ApiResponse> PostAsync(string caminho, string jsonPayload, CancellationToken ct)
    {
        try
        {
            using var conteudo = new StringContent(jsonPayload, Encoding.UTF8, "application/json");
            using var resposta = await _http.PostAsync(caminho, conteudo, ct);
            var corpo = await resposta.Content.ReadAsStringAsync(ct);

            if (resposta.IsSuccessStatusCode)
                return ApiResponse.Ok(corpo);

            // Sem corpo, o motivo é o próprio status HTTP.
            return ApiResponse.Falha(string.IsNullOrWhiteSpace(corpo)
                ? $"HTTP {(int)resposta.StatusCode} {resposta.ReasonPhrase}"
                : corpo);
        }
        catch (HttpRequestException)
        {
            return ApiResponse.Falha(ServidorNaoEncontrado);
        }
        catch (TaskCanceledException) when (!ct.IsCancellationRequested)
        {
            // Tempo esgotado: o servidor não respondeu.
            return ApiResponse.Falha(ServidorNaoEncontrado);
        }
    }
}
