/*
 * Reads hardware identifiers through WMI queries and packs them, together with the machine name,
 * into a HardwareData. LerWmi is also shared with HardwareInfoService for its single-value
 * lookups.
 */
using System.Management;
using System.Runtime.Versioning;
using PainelBririLix.Domain.Entities;
using PainelBririLix.Domain.Interfaces;

namespace PainelBririLix.Infrastructure.Licensing
{
    /// <summary>
    /// Coleta pelo WMI os identificadores de hardware usados no fingerprint desta máquina.
    /// </summary>
    [SupportedOSPlatform("windows")]
    public sealed class MachineInfoCollector : IMachineInfoCollector
    {
        /// <summary>
        /// Each field is an independent query, so a failing query leaves only that argument empty.
        /// </summary>
        public HardwareData Coletar() => new(
            LerWmi("Win32_BaseBoard", "SerialNumber"),
            LerWmi("Win32_BIOS", "SerialNumber"),
            LerWmi("Win32_ComputerSystemProduct", "UUID"),
            LerWmi("Win32_OperatingSystem", "Caption"),
            Environment.MachineName);

        // Primeiro valor não vazio da propriedade; vazio quando a consulta falha.
        internal static string LerWmi(string classe, string propriedade)
        {
            try
            {
                using var searcher = new ManagementObjectSearcher($"SELECT {propriedade} FROM {classe}");
                foreach (var item in searcher.Get())
                {
                    // Each returned ManagementObject is disposed as soon as it is read, including
                    // the one whose value is returned.
                    using (item)
                    {
                        var valor = item[propriedade]?.ToString()?.Trim();
                        // Whitespace-only values trim to empty and are skipped, so an instance
                        // reporting blanks falls through to the next instance or to the empty
                        // result.
                        if (!string.IsNullOrEmpty(valor)) return valor;
                    }
                }
            }
            catch (ManagementException) { }
            return string.Empty;
        }
    }
}
