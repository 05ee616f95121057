using PainelBririLix.Application.DTOs;

namespace PainelBririLix.Application.Tarefas;

/// <summary>
/// Define a estrutura de um tipo de nota fiscal eletrônica.
/// Os templates são concatenados sem espaço (Param1 + Param2 + Param3).
/// </summary>
public sealed record DefinicaoTipoNota(
    string Nome,
    string Param1,
    string Param2,
    string Param3)
{
    /// <summary>
    /// Rebuilt on every access. The parts join with no separator, so each part must carry its own
    /// delimiters: "a;" + "b" + ";c" gives "a;b;c". A null part counts as empty.
    /// </summary>
    public string Template => Param1 + Param2 + Param3;

    /// <summary>Constrói o template substituindo placeholders com os valores informados.</summary>
    public string Construir(string server, string porta, string usuario, string senha, string bancodados) =>
        Template
            .Replace("{server}", server)
            .Replace("{porta}", porta)
            .Replace("{usuario}", usuario)
            .Replace("{senha}", senha)
            .Replace("{bancodados}", bancodados);

    /// <summary>Constrói o template a partir de um ConexaoDto (conveniência).</summary>
    public string Construir(ConexaoDto c) =>
        Construir(c.Servidor, c.Porta, c.Usuario, c.Senha, c.BancoDados);
}
