namespace PainelBririLix.Infrastructure.Http;

/// <summary>
/// Endereço da API BririLix (seção "BririLixApi" das configurações), usado pelos clientes HTTP.
/// </summary>
public sealed class BririLixApiOptions
{
    public const string Secao = "BririLixApi";

    public string BaseUrl { get; set; } = "http://localhost:3001";

    public int TimeoutSegundos { get; set; } = 30;

    internal HttpClient CriarHttpClient() => new()
    {
        BaseAddress = new Uri(BaseUrl.TrimEnd('/') + "/"),
        Timeout = TimeSpan.FromSeconds(TimeoutSegundos)
    };
}
