namespace PainelBririLix.Infrastructure.Http;

/// <summary>
/// Endereço da API BririLix (seção "BririLixApi" das configurações), usado pelos clientes HTTP.
/// </summary>
public sealed class BririLixApiOptions
{
    public string BaseUrl { get; set; } = "http://localhost:3001";

    /// <summary>Endereço do servidor de downloads: o catálogo downloads.txt e os pacotes dos produtos.</summary>
    public string UrlDownloads { get; set; } = "https://downloads.example";

    internal HttpClient CriarHttpClient() => new() { BaseAddress = new Uri(BaseUrl.TrimEnd('/') + "/") };
}
