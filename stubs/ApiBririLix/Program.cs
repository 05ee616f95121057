// Stand-in for the BririLix web API (sign-in, licence and update services), which cannot be had here.
// Both panels (WinForms/VB and WPF/C#) call it. Sign-in answers from the accounts in contas.json;
// every licence/serial request is always refused; the bank list is kept in memory; /downloads/
// serves the files of the downloads folder and /downloads.txt lists them. Default address
// http://localhost:3001 (--urls changes it).
using System.Collections.Concurrent;
using System.Security.Cryptography;
using System.Text;
using System.Text.Json;
using System.Text.Encodings.Web;
using System.Text.Json.Nodes;
using Microsoft.Extensions.FileProviders;

var builder = WebApplication.CreateBuilder(new WebApplicationOptions
{
    Args = args,
    ContentRootPath = AppContext.BaseDirectory
});
var app = builder.Build();

var contas = JsonNode.Parse(File.ReadAllText(
    Path.Combine(app.Environment.ContentRootPath, builder.Configuration["Contas"] ?? "contas.json")))!.AsArray();
var bancos = new ConcurrentDictionary<string, List<JsonObject>>();

const string LicencaRecusada = "Licença não autorizada: este servidor não libera seriais nem ativações.";

// ── Sign-in ─────────────────────────────────────────────────────────────────

app.MapPost("/auth", (JsonObject corpo, HttpRequest req) =>
{
    var conta = contas.FirstOrDefault(c =>
        string.Equals((string)c!["login"], (string)corpo["login"], StringComparison.OrdinalIgnoreCase));
    if (conta is null || (string)conta["senha"] != (string)corpo["senha"])
        return Results.Text("Usuário ou senha inválidos.", statusCode: 401);
    return RespostaCliente(conta, req);
});

app.MapPost("/authDia", (JsonObject corpo, HttpRequest req) =>
{
    var conta = ContaPorToken((string)corpo["hash"], "PAINEL");
    return conta is null
        ? Results.Text("Cliente não encontrado. Faça o login novamente.", statusCode: 401)
        : RespostaCliente(conta, req);
});

app.MapPost("/auth/resetSenha", (JsonObject corpo) =>
{
    var conta = contas.FirstOrDefault(c =>
        string.Equals((string)c!["cliente"]!["email"], (string)corpo["email"], StringComparison.OrdinalIgnoreCase)
        && Digitos((string)c["cliente"]!["cnpjCliente"]) == Digitos((string)corpo["cnpjCliente"]));
    return conta is null
        ? Results.Text("E-mail ou CNPJ/CPF não conferem com o cadastro.", statusCode: 404)
        : Results.Text("As instruções para redefinir a senha foram enviadas ao e-mail cadastrado.");
});

// ── Licence and serial: always refused ──────────────────────────────────────

app.MapPost("/serial/consulta", () => Results.Json(
    new { existe = false, statusSerial = "", serial = "", mensagem = LicencaRecusada }, statusCode: 401));

app.MapPost("/auth/activate", () => Results.Json(
    new { sucesso = false, mensagem = LicencaRecusada, serialGerado = "" }, statusCode: 401));

app.MapGet("/confirmation", () => Results.Json(
    new Dictionary<string, object> { ["liberar_acesso"] = false, ["status"] = "bloqueado", ["mensagem"] = LicencaRecusada },
    statusCode: 401));

foreach (var rota in new[] { "/serial/valida", "/serial/autentica", "/serial/acesso", "/serial/sucessoInstalacao",
                             "/auth/ativarServidor", "/maquina/consulta" })
    app.MapPost(rota, () => Results.Text(LicencaRecusada, statusCode: 401));

// ── Bank list (per client, by the AccessToken header), kept in memory ───────

app.MapPost("/bancos/lista", (HttpRequest req, List<JsonObject> lista) =>
{
    var cnpj = CnpjPorAccessToken(req);
    if (cnpj is null) return Results.Text("AccessToken inválido.", statusCode: 401);
    bancos[cnpj] = lista;
    return Results.Json(lista);
});

app.MapPut("/bancos", (HttpRequest req, List<JsonObject> lista) =>
{
    var cnpj = CnpjPorAccessToken(req);
    if (cnpj is null) return Results.Text("AccessToken inválido.", statusCode: 401);
    var atual = bancos.GetOrAdd(cnpj, _ => new List<JsonObject>());
    lock (atual)
    {
        foreach (var banco in lista)
        {
            atual.RemoveAll(b => (int?)b["idBancoCliente"] == (int?)banco["idBancoCliente"]);
            atual.Add(banco);
        }
        return Results.Json(atual);
    }
});

app.MapDelete("/bancos", async (HttpRequest req) =>
{
    var cnpj = CnpjPorAccessToken(req);
    if (cnpj is null) return Results.Text("AccessToken inválido.", statusCode: 401);
    var corpo = await JsonNode.ParseAsync(req.Body);
    var atual = bancos.GetOrAdd(cnpj, _ => new List<JsonObject>());
    lock (atual)
    {
        atual.RemoveAll(b => (int?)b["idBancoCliente"] == (int?)corpo?["id"]);
        return Results.Json(atual);
    }
});

// ── Product packages ────────────────────────────────────────────────────────

var pastaDownloads = Path.Combine(app.Environment.ContentRootPath, builder.Configuration["Downloads"] ?? "downloads");
Directory.CreateDirectory(pastaDownloads);
app.UseStaticFiles(new StaticFileOptions
{
    FileProvider = new PhysicalFileProvider(pastaDownloads),
    RequestPath = "/downloads",
    ServeUnknownFileTypes = true
});
// The catalogue the WPF panel reads: one line per package, "name<*>true<*>file".
app.MapGet("/downloads.txt", () => string.Join("\n", Directory.GetFiles(pastaDownloads, "*.zip").Order()
    .Select(f => $"{Path.GetFileNameWithoutExtension(f)}<*>true<*>{Path.GetFileName(f)}")));

app.Run();

// The client JSON of an account; links that start with "/" point at this stand-in's own address.
IResult RespostaCliente(JsonNode conta, HttpRequest req)
{
    var cliente = conta["cliente"]!.DeepClone();
    var baseUrl = $"{req.Scheme}://{req.Host}";
    foreach (var produto in (cliente["produtosContratados"]?.AsArray() ?? new JsonArray())
                 .Concat(cliente["produtosNaoContratados"]?.AsArray() ?? new JsonArray()))
        if (((string)produto!["linkDownload"])?.StartsWith('/') == true)
            produto["linkDownload"] = baseUrl + (string)produto["linkDownload"];
    if (((string)cliente["versaoPainel"]?["urlPacote"])?.StartsWith('/') == true)
        cliente["versaoPainel"]!["urlPacote"] = baseUrl + (string)cliente["versaoPainel"]!["urlPacote"];
    return Results.Text(cliente.ToJsonString(new JsonSerializerOptions { Encoder = JavaScriptEncoder.UnsafeRelaxedJsonEscaping }),
                        "application/json; charset=utf-8");
}

JsonNode ContaPorToken(string token, string produto) => contas.FirstOrDefault(c =>
    string.Equals(GerarToken((string)c!["cliente"]!["cnpjCliente"], produto), token, StringComparison.OrdinalIgnoreCase));

string CnpjPorAccessToken(HttpRequest req)
{
    var token = Uri.UnescapeDataString(req.Headers["AccessToken"].ToString());
    return (string)ContaPorToken(token, "GD-SERVICO-ATUALIZACAO")?["cliente"]?["cnpjCliente"];
}

// The same token as ICriptografiaService.GerarToken (C#) and CriptografiaService.EncryptedDadosCliente (VB):
// lower-case hex SHA-256 of the UTF-8 text "{cnpj}|{produto}".
static string GerarToken(string cnpj, string produto)
    => Convert.ToHexStringLower(SHA256.HashData(Encoding.UTF8.GetBytes($"{cnpj}|{produto}")));

static string Digitos(string texto) => new((texto ?? "").Where(char.IsDigit).ToArray());
