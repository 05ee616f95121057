// Stand-in for a BuddyWin/BuddyWeb product executable (host program): appends to execucoes.txt beside
// itself the name it was started under, its arguments and the config_agente.txt it finds (in its own folder
// or the working folder), then exits with code 0.
using System;
using System.IO;
using System.Text;

namespace ExecutavelProduto
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            var caminho = System.Reflection.Assembly.GetExecutingAssembly().Location;
            var pasta = Path.GetDirectoryName(caminho);
            string config = null;
            foreach (var candidata in new[] { Path.Combine(pasta, "config_agente.txt"), Path.Combine(Environment.CurrentDirectory, "config_agente.txt") })
            {
                if (File.Exists(candidata)) { config = File.ReadAllText(candidata, Encoding.GetEncoding("latin1")); break; }
            }
            var registro = new StringBuilder()
                .AppendLine("executavel=" + Path.GetFileName(caminho))
                .AppendLine("argumentos=" + string.Join(" ", args))
                .AppendLine("config_agente=" + (config ?? string.Empty))
                .AppendLine();
            File.AppendAllText(Path.Combine(pasta, "execucoes.txt"), registro.ToString(), new UTF8Encoding(false));
            return 0;
        }
    }
}
