' Builds in-memory DataTables whose column names and types describe clients, products, panel
' versions, add-ons and configuration, and fills them with one row per model object. Each Criar
' function defines a table's columns, and the matching Adicionar method copies one model's
' properties into a new row of that table and appends it. Callers must build the table with the
' matching Criar function first, because rows are filled by column name.
Imports PainelBririlix.Modelo

Public Class GerenciadorSQLite
    Public Function CriarClienteDataTable() As DataTable
        Dim dataTable As New DataTable()
        With dataTable.Columns

            .Add("cnpj_cliente", GetType(String))
            .Add("id_cliente_bririlix", GetType(String))
            .Add("exibir_dados_relatorio", GetType(Integer))
            .Add("razao_social", GetType(String))
            .Add("cliente_valido", GetType(String))
            .Add("email", GetType(String))
            .Add("senha", GetType(String))
            .Add("numero_serie", GetType(String))
        End With

        Return dataTable
    End Function

    ''' <summary>
    ''' Expects a table from CriarClienteDataTable, since indexing a DataRow by a column name the
    ''' table lacks throws an ArgumentException.
    ''' </summary>
    Public Sub AdicionarClienteAoDataTable(cliente As ClienteDto, ByRef dataTable As DataTable)

        Dim newRow As DataRow = dataTable.NewRow()
        With cliente
            newRow("cnpj_cliente") = .CnpjCliente
            newRow("id_cliente_bririlix") = .IdClienteBririlix
            ' Stores the flag as an integer, so a Boolean True becomes 1 and False becomes 0.
            newRow("exibir_dados_relatorio") = Convert.ToInt32(.ExibirDadosRelatorio)
            newRow("razao_social") = .RazaoSocial
            ' The cliente_valido column takes SituacaoCliente, so the column and property names
            ' differ here.
            newRow("cliente_valido") = .SituacaoCliente
            newRow("email") = .Email
            newRow("senha") = .Senha
            newRow("numero_serie") = .numeroSerie
        End With

        dataTable.Rows.Add(newRow)
    End Sub
    ''' <summary>
    ''' Integer columns instalado and mostrar_painel hold flags, and quantidade_empresas holds a
    ''' count.
    ''' </summary>
    Public Function CriarProdutosDataTable() As DataTable
        Dim dataTable As New DataTable()
        With dataTable.Columns
            .Add("codigo", GetType(String))
            .Add("nome", GetType(String))
            .Add("img", GetType(String))
            .Add("status", GetType(String))
            .Add("link_download", GetType(String))
            .Add("link_informativo", GetType(String))
            .Add("instalado", GetType(Integer))
            .Add("mes_cancelamento", GetType(String))
            .Add("quantidade_empresas", GetType(Integer))
            .Add("mostrar_painel", GetType(Integer))

        End With

        Return dataTable
    End Function
    ''' <summary>
    ''' Friend keeps the version table builders visible only inside this assembly.
    ''' </summary>
    Friend Function CriarVersaoDataTable() As DataTable
        Dim dataTable As New DataTable()
        With dataTable.Columns
            .Add("id_versao", GetType(String))
            .Add("versao_painel", GetType(String))
            .Add("UUId", GetType(String))
            .Add("versao_atualizada", GetType(Integer))

        End With

        Return dataTable
    End Function

    ''' <summary>
    ''' The table is passed ByVal, but DataTable is a reference type, so the new row still lands in
    ''' the caller's table.
    ''' </summary>
    Friend Sub AdicionarVersaoAoDataTable(versao As PainelBririlix.Modelo.VersaoPainel, ByVal versaoDataTable As DataTable)
        Dim newRow As DataRow = versaoDataTable.NewRow()
        With versao
            newRow("id_versao") = .Id
            newRow("versao_painel") = .Versao
            newRow("UUId") = .UUId

            ' Every row added here starts with versao_atualizada set to 0, whatever the
            ' VersaoPainel object holds.
            newRow("versao_atualizada") = 0
        End With

        versaoDataTable.Rows.Add(newRow)
    End Sub

    Public Sub AdicionarProdutoAoDataTable(produto As Produto, ByRef dataTable As DataTable)

        Dim newRow As DataRow = dataTable.NewRow()
        With produto
            newRow("codigo") = .codigoProduto
            newRow("nome") = .Nome
            newRow("img") = .Icone
            newRow("status") = .SituacaoProduto
            newRow("link_download") = .LinkDownload
            newRow("link_informativo") = .LinkInformativo
            newRow("instalado") = .Instalado
            ' Convert.ToString turns Nothing into an empty string, so a missing or empty
            ' MesCancelamento is replaced by the current month formatted as two-digit month,
            ' slash, four-digit year.
            newRow("mes_cancelamento") = If(String.IsNullOrEmpty(Convert.ToString(.MesCancelamento)), DateTime.Now.ToString("MM/yyyy"), .MesCancelamento)
            newRow("quantidade_empresas") = .QuantidadeEmpresas
            ' MostrarPainel is stored as an integer to match the mostrar_painel column type.
            newRow("mostrar_painel") = Convert.ToInt32(.MostrarPainel)

        End With

        dataTable.Rows.Add(newRow)
    End Sub

    ''' <summary>
    ''' Every add-on column is a string, including codigo_produto.
    ''' </summary>
    Public Function CriarAditivoDataTable() As DataTable
        Dim dataTable As New DataTable()
        With dataTable.Columns
            .Add("nome_aditivo", GetType(String))
            .Add("produto", GetType(String))
            .Add("menu_key", GetType(String))
            .Add("situacao", GetType(String))
            .Add("codigo_produto", GetType(String))

        End With

        Return dataTable
    End Function

    ''' <summary>
    ''' All five values are copied as they are, with no defaults or conversion.
    ''' </summary>
    Public Sub AdicionarAditivoAoDataTable(aditivo As Aditivo, ByRef dataTable As DataTable)

        Dim newRow As DataRow = dataTable.NewRow()
        With aditivo
            newRow("nome_aditivo") = .NomeAditivo
            newRow("produto") = .Produto
            newRow("menu_key") = .MenuKey
            newRow("situacao") = .Situacao
            newRow("codigo_produto") = .CodigoProduto

        End With

        dataTable.Rows.Add(newRow)
    End Sub

    Public Function CriarConfiguracaoDataTable() As DataTable
        Dim dataTable As New DataTable()
        With dataTable.Columns
            ' This is the only DateTime column among these tables, so DataUltimoAcesso must be
            ' convertible to DateTime.
            .Add("data_ultimo_acesso", GetType(DateTime))
            .Add("tipo_instalacao", GetType(String))
            .Add("cnpj_cliente", GetType(String))
            .Add("opt", GetType(Integer))
            .Add("remoto", GetType(Integer))
            .Add("vacum", GetType(Integer))
            .Add("bkp", GetType(Integer))
            .Add("homologacao", GetType(Integer))
            .Add("sat", GetType(Integer))
        End With

        Return dataTable
    End Function

    ''' <summary>
    ''' Values are assigned by column name, so their order here need not match the column order in
    ''' CriarConfiguracaoDataTable.
    ''' </summary>
    Public Sub AdicionarConfiguracaoAoDataTable(configuracao As Configuracao, ByRef dataTable As DataTable)

        Dim newRow As DataRow = dataTable.NewRow()
        With configuracao

            newRow("cnpj_cliente") = .CnpjCliente
            newRow("data_ultimo_acesso") = .DataUltimoAcesso
            newRow("tipo_instalacao") = .TipoInstalacao
            ' opt, remoto, vacum, bkp, homologacao and sat all go into Integer columns, so each
            ' value must convert to an integer when the row is filled.
            newRow("opt") = .opt
            newRow("remoto") = .remoto
            newRow("vacum") = .vacum
            newRow("bkp") = .bkp
            newRow("homologacao") = .homologacao
            newRow("sat") = .sat

        End With

        dataTable.Rows.Add(newRow)
    End Sub
End Class
