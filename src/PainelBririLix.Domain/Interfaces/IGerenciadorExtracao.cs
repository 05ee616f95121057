/*
 * Contract for checking extractor availability and for extracting an archive into a folder while
 * reporting integer progress through a callback.
 */
using System;
using System.Threading.Tasks;

namespace PainelBririLix.Domain.Interfaces;

public interface IGerenciadorExtracao
{
    bool WinRarInstalado();
    bool ExtratorDisponivel();
    Task ExtrairComProgressoAsync(string arquivo, string diretorioDestino, Action<int> reportarProgresso);
}
