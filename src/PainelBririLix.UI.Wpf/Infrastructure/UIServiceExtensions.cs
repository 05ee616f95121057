using Microsoft.Extensions.DependencyInjection;
using PainelBririLix.Application.Interfaces;
using PainelBririLix.Application.Services;
using PainelBririLix.Application.Session;
using PainelBririLix.Domain.Interfaces;
using PainelBririLix.UI.Wpf.ViewModels;
using PainelBririLix.UI.Wpf.ViewModels.Painel;
using PainelBririLix.UI.Wpf.Views;
using System.Windows;

namespace PainelBririLix.UI.Wpf.Infrastructure;

public static class UIServiceExtensions
{
    public static IServiceCollection AddWpfServices(this IServiceCollection services)
    {
        // LoginViewModel is built by hand from services resolved out of the requesting provider.
        // Every registration here is transient, so each resolution creates a new instance,
        // including PainelPrincipalView.
        services.AddTransient<LoginViewModel>(sp =>
        {
            var sessao = sp.GetRequiredService<SessaoUsuario>();
            var validacao = sp.GetRequiredService<IValidacaoService>();
            var licenseService = sp.GetRequiredService<ILicenseService>();
            return new LoginViewModel(validacao, licenseService, sessao);
        });

        services.AddTransient<ClienteInfoViewModel>();
        services.AddTransient<ProdutosViewModel>();
        services.AddTransient<WorkstationViewModel>();
        services.AddTransient<AvisosViewModel>();
        services.AddTransient<PainelPrincipalViewModel>();

        services.AddTransient<PainelPrincipalView>();
        return services;
    }
}
