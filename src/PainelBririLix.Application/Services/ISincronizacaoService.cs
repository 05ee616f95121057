using PainelBririLix.Application.DTOs;
using PainelBririLix.Domain.Enums;

namespace PainelBririLix.Application.Services;

/// <summary>
/// Serviço de sincronização com a API.
/// Orquestra a sincronização completa dos dados com o servidor.
/// </summary>
public interface ISincronizacaoService
{
    /// <summary>
    /// Carrega na sessão o cliente gravado no banco local.
    /// </summary>
    Task CarregarDadosAsync(CancellationToken ct = default);

    /// <summary>
    /// Carrega dados locais da API sem sincronização (modo offline).
    /// </summary>
    Task<ClienteDto> CarregarDadosLocaisAsync(CancellationToken ct = default);
    
    /// <summary>
    /// Atualiza o banco local com os dados retornados pela API.
    /// </summary>
    Task AtualizarBaseDadosLocalAsync(ClienteDto cliente, bool preservarUltimoAcesso, CancellationToken ct = default);
    
    /// <summary>
    /// Returns a result object, unlike CarregarDadosAsync; preservarUltimoAcesso controls whether
    /// last access is kept.
    /// </summary>
    Task<SincronizacaoResultado> SincronizarAsync(
        ClienteDto cliente, 
        bool preservarUltimoAcesso, 
        CancellationToken ct = default);
    
    /// <summary>
    /// These calls delegate per-product updates.
    /// </summary>
    Task AtualizarSerialAsync(string serialKey, string nomeProduto, CancellationToken ct = default);
    Task AtualizarInstalacaoProdutoAsync(string nomeProduto, int instalado, TabelaProduto tabela, CancellationToken ct = default);
    Task AtualizarStatusProdutoAsync(string nomeProduto, string novoStatus, TabelaProduto tabela, CancellationToken ct = default);
}
