/*
 * Mutable entry for one release: a version string that defaults to empty, an optional date and
 * title, and a list of item texts that starts empty.
 */
using System.Collections.Generic;

namespace PainelBririLix.Domain.Entities;

public sealed class ReleaseNotesEntry
{
    public string Versao { get; set; } = string.Empty;
    public string? Data { get; set; }
    public string? Titulo { get; set; }
    public List<string> Itens { get; set; } = new();
}
