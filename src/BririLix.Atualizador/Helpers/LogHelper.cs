using System;

namespace BririLix.Atualizador.Helpers
{
    /// <summary>
    /// Registro simples do atualizador: cada linha vai para o console com data e hora.
    /// </summary>
    static class LogHelper
    {
        public static void Info(string mensagem)
        {
            Console.WriteLine($"[{DateTime.Now:yyyy-MM-dd HH:mm:ss}] {mensagem}");
        }
    }
}
