/*
 * Answers single hardware and OS queries for this machine. Processor, board and OS go through
 * MachineInfoCollector.LerWmi, so each one is an empty string when WMI returns nothing or fails.
 * The MAC address comes from the network interfaces.
 */
using System.Net.NetworkInformation;
using System.Runtime.Versioning;
using PainelBririLix.Domain.Interfaces;

namespace PainelBririLix.Infrastructure.Licensing
{
    /// <summary>
    /// Dados de hardware e do sistema operacional desta máquina (WMI e interfaces de rede).
    /// </summary>
    [SupportedOSPlatform("windows")]
    public sealed class HardwareInfoService : IHardwareInfoService
    {
        public string ObterProcessadorId() => MachineInfoCollector.LerWmi("Win32_Processor", "ProcessorId");

        public string ObterPlacaMaeId() => MachineInfoCollector.LerWmi("Win32_BaseBoard", "SerialNumber");

        public string ObterSistemaOperacional() => MachineInfoCollector.LerWmi("Win32_OperatingSystem", "Caption");

        /// <summary>
        /// Takes the first non-empty physical address among interfaces that are up and not
        /// loopback, in the order the system lists them. The address is uppercase hex without
        /// separators, or empty when no interface qualifies.
        /// </summary>
        public string ObterEnderecoMac() => NetworkInterface.GetAllNetworkInterfaces()
            .Where(n => n.OperationalStatus == OperationalStatus.Up && n.NetworkInterfaceType != NetworkInterfaceType.Loopback)
            .Select(n => n.GetPhysicalAddress().ToString())
            .FirstOrDefault(mac => !string.IsNullOrEmpty(mac)) ?? string.Empty;
    }
}
