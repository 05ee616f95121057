using System;
using System.Collections.Generic;
using System.Linq;

namespace PainelBririLix.Application.Tarefas;

/// <summary>
/// Fonte única dos tipos de nota suportados pela importação automática.
/// </summary>
public static class TiposNotaImportacao
{
    /// <summary>
    /// Each entry's Nome must be unique ignoring case, because Por returns only the first match;
    /// the string templates keep their {placeholders} unresolved here.
    /// </summary>
    public static readonly IReadOnlyList<DefinicaoTipoNota> Todos =
    [
        new DefinicaoTipoNota("NFE", "|tipoimportacao=1", "|server={server}|porta={porta}|usuario={usuario}|senha={senha}|bancodados={bancodados}", "|automatica=true|arquivo=|rpa=true|usuariobririlix=False"),
        new DefinicaoTipoNota("NFSE", "|tipoimportacao=5", "|server={server}|porta={porta}|usuario={usuario}|senha={senha}|bancodados={bancodados}", "|automatica=true|arquivo=|rpa=true|usuariobririlix=False")
    ];

    /// <summary>Lookup case-insensitive por nome; null se desconhecido.</summary>
    public static DefinicaoTipoNota? Por(string nome) =>
        Todos.FirstOrDefault(d => d.Nome.Equals(nome, StringComparison.OrdinalIgnoreCase));
}

/// <summary>
/// Definição do tipo "CND" para a importação automática.
/// </summary>
public static class ImportacaoCndDefinicao
{
    public static readonly DefinicaoTipoNota Cnd = new("CND", "|server={server}|porta={porta}|usuario={usuario}|senha={senha}|bancodados={bancodados}", "|usuariosistema=robo_rpa|competencia=|usuariobririlix=false", "|automatica=true|rpa=true");
}
