/*
 * Declares the license calls with typed requests and responses: confirm, activate and query each
 * take a Licensing request object and return its own response type.
 */
using PainelBririLix.Application.Licensing;

namespace PainelBririLix.Application.Interfaces;

public interface ILicenseApiClient
{
    Task<ConfirmationResponse>     ConfirmAsync(ConfirmationRequest request, CancellationToken ct = default);
    Task<ActivationResponse>       ActivateAsync(ActivationRequest request, CancellationToken ct = default);
    Task<ConsultaResponse>         ConsultarAsync(ConsultaRequest request, CancellationToken ct = default);
}
