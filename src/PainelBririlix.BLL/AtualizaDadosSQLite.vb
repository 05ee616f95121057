Imports PainelBririlix.Modelo
Imports PainelBririLix.DAL

''' <summary>
''' Carrega o cliente do banco local para o contexto e grava nele o que a API devolve: cliente,
''' produtos, aditivos, configuração com o último acesso e versão do painel.
''' </summary>
Public Class AtualizaDadosSQLite
    Private Const ProdutoContratado As String = "produto_contratado", ProdutoNaoContratado As String = "produto_nao_contratado"
    Private Const AditivoContratado As String = "aditivo_contratado", AditivoNaoContratado As String = "aditivo_nao_contratado"
    Private ReadOnly _appContext As GDContext, _painelDAL As PainelDAL

    Sub New(appContext As GDContext)
        If appContext Is Nothing Then
            Throw New ArgumentNullException(NameOf(appContext))
        End If
        Me._appContext = appContext
        _painelDAL = New PainelDAL
    End Sub

    Public Sub CarregaDados()
        _appContext.Cliente = _painelDAL.BuscaCliente()
    End Sub

    ''' <summary>
    ''' Com sincronizacao, mantém a data do último acesso já gravada; sem ela, grava o acesso de
    ''' agora. O cliente recebido passa a ser o cliente do contexto.
    ''' </summary>
    Public Sub AtualizaBaseDadosLocal(cliente As ClienteDto, sincronizacao As Boolean)
        If cliente Is Nothing Then Return
        Dim configAtual = _painelDAL.BuscaCliente().Configuracao?.FirstOrDefault()

        _painelDAL.AtualizarCliente(cliente)

        ' Cada produto vai para a sua tabela e sai da oposta, quando o contrato muda.
        AtualizaProdutos(cliente.ProdutosContratados, ProdutoContratado, ProdutoNaoContratado)
        AtualizaProdutos(cliente.ProdutosNaoContratados, ProdutoNaoContratado, ProdutoContratado)

        _painelDAL.RemoveAditivosDuplicados()
        AtualizaAditivos(cliente.AditivosContratados, AditivoContratado, AditivoNaoContratado)
        AtualizaAditivos(cliente.AditivosNaoContratados, AditivoNaoContratado, AditivoContratado)

        _painelDAL.AtualizarConfiguracao(New Entity.Configuracao With {
            .CnpjCliente = cliente.CnpjCliente,
            .DataUltimoAcesso = If(sincronizacao AndAlso configAtual IsNot Nothing, configAtual.DataUltimoAcesso, Date.Now),
            .TipoInstalacao = configAtual?.TipoInstalacao,
            .Opt = configAtual?.opt,
            .Remoto = configAtual?.remoto,
            .Vacum = configAtual?.vacum,
            .Bkp = configAtual?.bkp,
            .Homologacao = configAtual?.homologacao,
            .Sat = configAtual?.sat
        })

        ' Sem versão no retorno, a tabela versao fica como está.
        If cliente.VersaoPainel IsNot Nothing Then
            _painelDAL.AtualizarVersaoPainel(New Entity.Versao With {
                .Id = cliente.VersaoPainel.Id,
                .Versao = cliente.VersaoPainel.Versao,
                .Detalhes = cliente.VersaoPainel.Detalhes,
                .Uuid = cliente.VersaoPainel.UUId
            })
        End If

        _painelDAL.RemoverMenuKeysAusentes(cliente)
        _appContext.Cliente = cliente
    End Sub

    Private Sub AtualizaProdutos(produtos As List(Of Produto), tabela As String, tabelaOposta As String)
        If produtos Is Nothing Then Return
        For Each produto In produtos
            If _painelDAL.VerificaSeProdutoExiste(tabela, produto.codigoProduto) Then
                _painelDAL.AtualizaProduto(produto, tabela)
            Else
                _painelDAL.AdicionaProduto(produto, tabela)
                _painelDAL.DeletaProduto(produto.codigoProduto, tabelaOposta)
            End If
        Next
    End Sub

    Private Sub AtualizaAditivos(aditivos As List(Of Aditivo), tabela As String, tabelaOposta As String)
        If aditivos Is Nothing Then Return
        For Each aditivo In aditivos
            If Not _painelDAL.VerificaSeAditivoExiste(tabela, aditivo.MenuKey, aditivo.CodigoProduto) Then
                _painelDAL.AdicionaAditivo(If(aditivo.NomeAditivo, String.Empty), If(aditivo.Produto, String.Empty), aditivo.MenuKey, If(aditivo.Situacao, String.Empty), aditivo.CodigoProduto, tabela)
                _painelDAL.DeletaAditivo(aditivo.MenuKey, If(aditivo.Produto, String.Empty), tabelaOposta)
            End If
        Next
    End Sub

    Public Sub AtualizaStatusProduto(nomeProduto As String, status As String, tabela As String)
        _painelDAL.AtualizaStatusProduto(nomeProduto, status, tabela)
    End Sub
End Class
