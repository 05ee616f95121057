// Stand-in for WMI (System.Management) on Linux: Mono's System.Management throws NotImplementedException.
// ManagementObjectSearcher runs a WQL "SELECT <properties> FROM <class>" against this machine:
// Win32_Processor from /proc/cpuinfo, Win32_BaseBoard from /sys/class/dmi/id. Only the members the panel calls.
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace System.Management
{
    /// <summary>
    /// Only the two classes in the switch below are answered, and any other class throws "Invalid
    /// class"; WMI itself serves many more classes.
    /// </summary>
    public class ManagementException : SystemException
    {
        public ManagementException(string message) : base(message) { }
    }

    public class ManagementBaseObject
    {
        private readonly Dictionary<string, object> _propriedades;

        internal ManagementBaseObject(Dictionary<string, object> propriedades) { _propriedades = propriedades; }

        /// <summary>The property's value; Nothing where this machine does not know it (as WMI gives a null property).</summary>
        public object this[string propertyName]
        {
            get
            {
                if (!_propriedades.TryGetValue(propertyName, out var valor)) throw new ManagementException("Not found");
                return valor;
            }
        }
    }

    public class ManagementObject : ManagementBaseObject
    {
        internal ManagementObject(Dictionary<string, object> propriedades) : base(propriedades) { }
    }

    public class ManagementObjectCollection : IEnumerable
    {
        private readonly List<ManagementObject> _objetos;
        internal ManagementObjectCollection(List<ManagementObject> objetos) { _objetos = objetos; }

        public IEnumerator GetEnumerator() => _objetos.GetEnumerator();
    }

    public class ManagementObjectSearcher : IDisposable
    {
        private static readonly Regex Wql = new Regex(@"^\s*SELECT\s+(?<props>.+?)\s+FROM\s+(?<classe>\w+)\s*$", RegexOptions.IgnoreCase);
        private readonly string _query;

        public ManagementObjectSearcher(string queryString) { _query = queryString; }

        public ManagementObjectCollection Get()
        {
            // The pattern accepts nothing after the class name, so a WQL query with a WHERE clause
            // fails the match and throws "Invalid query". Real WQL accepts WHERE.
            var m = Wql.Match(_query ?? string.Empty);
            if (!m.Success) throw new ManagementException("Invalid query");
            List<Dictionary<string, object>> instancias;
            switch (m.Groups["classe"].Value.ToLowerInvariant())
            {
                case "win32_processor": instancias = Processadores(); break;
                case "win32_baseboard": instancias = new List<Dictionary<string, object>> { PlacaMae() }; break;
                default: throw new ManagementException("Invalid class");
            }
            // The property list is split on commas and each name must exist, so "SELECT * FROM
            // ..." asks for a property literally named "*" and throws. In WMI, * selects every
            // property.
            var props = m.Groups["props"].Value.Split(',').Select(p => p.Trim()).ToList();
            return new ManagementObjectCollection(instancias.Select(todas =>
            {
                var escolhidas = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                foreach (var par in todas)
                    if (props.Contains(par.Key, StringComparer.OrdinalIgnoreCase)) escolhidas[par.Key] = par.Value;
                foreach (var p in props.Where(p => !escolhidas.ContainsKey(p)))
                    throw new ManagementException("Invalid query");
                return new ManagementObject(escolhidas);
            }).ToList());
        }

        public void Dispose() { }

        /// <summary>One instance per physical processor of /proc/cpuinfo.</summary>
        private static List<Dictionary<string, object>> Processadores()
        {
            var blocos = LerTexto("/proc/cpuinfo").Split(new[] { "\n\n" }, StringSplitOptions.RemoveEmptyEntries)
                .Select(b => b.Split('\n').Where(l => l.Contains(':'))
                    .GroupBy(l => l.Substring(0, l.IndexOf(':')).Trim())
                    .ToDictionary(g => g.Key, g => g.First().Substring(g.First().IndexOf(':') + 1).Trim()))
                .Where(b => b.ContainsKey("processor"))
                .ToList();
            return blocos.GroupBy(b => Valor(b, "physical id") ?? "0").Select(g =>
            {
                var b = g.First();
                return new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
                {
                    ["ProcessorId"] = IdProcessador(b)
                };
            }).ToList();
        }

        // x86 feature flags in the order of CPUID leaf 1 EDX bits 0..31 (null: reserved bit).
        private static readonly string[] BitsEdx =
        {
            "fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", null, "sep", "mtrr", "pge", "mca", "cmov",
            "pat", "pse36", "pn", "clflush", null, "dts", "acpi", "mmx", "fxsr", "sse", "sse2", "ss", "ht", "tm", "ia64", "pbe"
        };

        /// <summary>
        /// As Windows gives it: CPUID leaf 1 EDX then EAX, 16 hex digits, rebuilt from the flags and the
        /// family/model/stepping of /proc/cpuinfo; on ARM the MIDR register from its implementer/part fields.
        /// </summary>
        private static string IdProcessador(Dictionary<string, string> b)
        {
            if (b.ContainsKey("flags"))
            {
                var flags = new HashSet<string>(b["flags"].Split(' '));
                uint edx = 0;
                for (int bit = 0; bit < 32; bit++)
                    if (BitsEdx[bit] != null && flags.Contains(BitsEdx[bit])) edx |= 1u << bit;
                uint familia = Numero(Valor(b, "cpu family")), modelo = Numero(Valor(b, "model")), passo = Numero(Valor(b, "stepping"));
                uint eax = (passo & 0xF) | ((modelo & 0xF) << 4) | ((modelo >> 4 & 0xF) << 16);
                eax |= familia > 15 ? (0xFu << 8) | ((familia - 15) << 20) : familia << 8;
                return edx.ToString("X8") + eax.ToString("X8");
            }
            if (b.ContainsKey("CPU implementer"))
            {
                uint midr = (Numero(Valor(b, "CPU implementer")) << 24) | (Numero(Valor(b, "CPU variant")) << 20) | (0xFu << 16)
                    | (Numero(Valor(b, "CPU part")) << 4) | Numero(Valor(b, "CPU revision"));
                return midr.ToString("X16");
            }
            return null;
        }

        private static Dictionary<string, object> PlacaMae() => new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            ["SerialNumber"] = LerDmi("board_serial")
        };

        private static string LerDmi(string campo)
        {
            var texto = LerTexto(Path.Combine("/sys/class/dmi/id", campo)).Trim();
            return texto.Length == 0 ? null : texto;
        }

        private static string LerTexto(string caminho)
        {
            try { return File.ReadAllText(caminho); }
            catch (IOException) { return string.Empty; }
            catch (UnauthorizedAccessException) { return string.Empty; }
        }

        private static string Valor(Dictionary<string, string> b, string chave) => b.TryGetValue(chave, out var v) ? v : null;

        private static uint Numero(string texto)
        {
            if (string.IsNullOrEmpty(texto)) return 0;
            return texto.StartsWith("0x", StringComparison.OrdinalIgnoreCase)
                ? uint.Parse(texto.Substring(2), NumberStyles.HexNumber)
                : uint.Parse(texto, CultureInfo.InvariantCulture);
        }
    }
}
