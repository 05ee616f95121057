namespace PainelBririLix.UI.Wpf.Infrastructure;

/// <summary>
/// Pedido de diálogo que o ViewModel entrega à View: título, mensagem e ícone.
/// </summary>
public sealed record DialogRequest(string Titulo, string Mensagem, IconeDialogo Icone);
