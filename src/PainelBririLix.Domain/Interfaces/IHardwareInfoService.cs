/*
 * Contract that returns processor, motherboard, operating system and MAC address details as
 * strings.
 */
namespace PainelBririLix.Domain.Interfaces;

public interface IHardwareInfoService
{
    string ObterProcessadorId();
    string ObterPlacaMaeId();
    string ObterSistemaOperacional();
    string ObterEnderecoMac();
}
