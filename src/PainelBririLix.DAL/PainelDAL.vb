' Reads and writes the panel's local SQLite database through Dapper: the customer record,
' contracted and uncontracted products, add-ons, panel configuration, version and update state,
' workstations and their favourite products. Each public method opens its own connection through
' AbrirConexao and closes it with Using, so nothing is shared between calls except the optional
' injected DbManager. Several tables (cliente, configuracao_painel, versao) are treated as
' single-row tables: writers delete every row and insert one, or update without a WHERE. Product
' rows are matched by code or by a trimmed, lower-cased name, and table names passed in by callers
' go through IdentificadorTabela before being spliced into SQL.
Imports System.Data.SQLite
Imports Dapper
Imports PainelBririlix.Modelo
Imports PainelBririlix.Modelo.Entity

Public Class PainelDAL
    ''' <summary>
    ''' Stays Nothing when the parameterless constructor is used; AbrirConexao then falls back to a
    ''' fresh DbManager for every connection.
    ''' </summary>
    Private ReadOnly _dbManager As DbManager

    ''' <summary>
    ''' Construtor de injeção de dependência.
    ''' </summary>
    Public Sub New(dbManager As DbManager)
        ' Rejecting Nothing here keeps the injected path distinct from the parameterless one,
        ' which deliberately leaves the field empty.
        If dbManager Is Nothing Then Throw New ArgumentNullException(NameOf(dbManager))
        Me._dbManager = dbManager
    End Sub

    ''' <summary>
    ''' Construtor padrão sem parâmetros para compatibilidade com o código existente.
    ''' </summary>
    Public Sub New()
        ' Leaving the field Nothing is what makes AbrirConexao build a new DbManager on each call
        ' instead of reusing one.
        Me._dbManager = Nothing
    End Sub

    ''' <summary>
    ''' Every caller wraps the returned connection in Using, so each public method gets a fresh
    ''' connection and owns its disposal.
    ''' </summary>
    Private Function AbrirConexao() As SQLiteConnection
        Dim manager = If(_dbManager, New DbManager())
        Return manager.AbreConexaoComBanco()
    End Function

    ''' <summary>
    ''' Always throws: a message containing "no such table" is wrapped in an exception asking for
    ''' reinstallation, with the original kept as InnerException; any other exception is thrown
    ''' again. Only BuscaCliente and BuscaVersao route their errors through here; the other methods
    ''' let exceptions propagate unchanged.
    ''' </summary>
    Private Shared Sub TratarExcecao(ex As Exception)
        If ex.Message.Contains("no such table") Then
            Throw New Exception("Falha ao abrir a conexão com o banco de dados. Reinstale o Painel de Acesso BririLix...", ex)
        Else
            Throw ex
        End If
    End Sub

    ''' <summary>
    ''' Produces the form compared against LOWER(nome) in the SQL, so a call with "  Produto X "
    ''' matches a stored "Produto x". Nothing or empty gives an empty string, which only matches
    ''' rows whose name lowers to empty.
    ''' </summary>
    Private Shared Function NormalizarNome(nome As String) As String
        If String.IsNullOrEmpty(nome) Then
            Return String.Empty
        End If
        Return nome.Trim().ToLowerInvariant()
    End Function

    ''' <summary>
    ''' Quotes a caller-supplied table name as a SQLite identifier by wrapping it in double quotes
    ''' and doubling any embedded double quote, so tab"x becomes "tab""x" and is read as one name
    ''' rather than as more SQL. Nothing is treated as an empty name.
    ''' </summary>
    Private Shared Function IdentificadorTabela(tabela As String) As String
        Return """" & If(tabela, String.Empty).Replace("""", """""") & """"
    End Function

    ''' <summary>
    ''' Builds the customer view from four tables on one connection. The customer row is read first;
    ''' the product and configuration tables are queried only when it exists.
    ''' </summary>
    Public Function BuscaCliente() As ClienteDto
        Try
            Using conexao = AbrirConexao()
                Dim clienteEntity = conexao.QueryFirstOrDefault(Of Cliente)("SELECT * FROM cliente")
                ' With no customer row an empty DTO is returned at once, so its product lists and
                ' configuration are left as the DTO's defaults rather than empty lists.
                If clienteEntity Is Nothing Then Return New ClienteDto

                ' buffered:=True materialises all rows before the connection is disposed at the
                ' end of the Using.
                Dim produtosContratadosEntity = conexao.Query(Of ProdutoContratado)("SELECT * FROM produto_contratado", buffered:=True).ToList()
                Dim produtosNaoContratadosEntity = conexao.Query(Of ProdutoNaoContratado)("SELECT * FROM produto_nao_contratado", buffered:=True).ToList()
                Dim configuracao = conexao.Query(Of Modelo.Configuracao)("SELECT * FROM configuracao_painel", buffered:=True).ToList()

                ' Null strings from the entity become empty strings here, and SituacaoCliente is
                ' filled from the ClienteValido column, mirroring how AtualizarCliente writes
                ' SituacaoCliente into cliente_valido.
                Return New ClienteDto() With {
                    .CnpjCliente = clienteEntity.CnpjCliente,
                    .IdClienteBririlix = clienteEntity.IdClienteBririlix,
                    .ExibirDadosRelatorio = CBool(clienteEntity.ExibirDadosRelatorio),
                    .RazaoSocial = clienteEntity.RazaoSocial,
                    .SituacaoCliente = If(clienteEntity.ClienteValido, String.Empty),
                    .Email = If(clienteEntity.Email, String.Empty),
                    .Senha = If(clienteEntity.Senha, String.Empty),
                    .numeroSerie = If(clienteEntity.NumeroSerie, String.Empty),
                    .ProdutosContratados = produtosContratadosEntity.Select(AddressOf MapearProdutoContratado).ToList(),
                    .ProdutosNaoContratados = produtosNaoContratadosEntity.Select(AddressOf MapearProdutoNaoContratado).ToList(),
                    .Configuracao = configuracao
                }
            End Using
        Catch ex As Exception
            ' TratarExcecao throws in every branch, so the Return after the Try is there only to
            ' give the function a value on every path the compiler can see.
            TratarExcecao(ex)
        End Try
        Return New ClienteDto
    End Function

    ''' <summary>
    ''' Converts a database row into the shared Produto model, replacing nulls with empty strings or
    ''' 0. QuantidadeEmpresas goes through CInt, which rounds to the nearest even integer on a tie
    ''' (2.5 gives 2, 3.5 gives 4), and MostrarPainel becomes True for any non-zero value.
    ''' </summary>
    Private Shared Function MapearProdutoContratado(p As ProdutoContratado) As Produto
        Return New Produto() With {
            .codigoProduto = If(p.Codigo, String.Empty),
            .Nome = If(p.Nome, String.Empty),
            .Icone = If(p.Img, String.Empty),
            .SituacaoProduto = If(p.Status, String.Empty),
            .LinkDownload = If(p.LinkDownload, String.Empty),
            .LinkInformativo = If(p.LinkInformativo, String.Empty),
            .Instalado = If(p.Instalado, 0),
            .MesCancelamento = If(p.MesCancelamento, String.Empty),
            .QuantidadeEmpresas = CInt(If(p.QuantidadeEmpresas, 0D)),
            .MostrarPainel = If(p.MostrarPainel, 0) <> 0,
            .SituacaoContrato = If(p.SituacaoContrato, String.Empty)
        }
    End Function

    ''' <summary>
    ''' Same mapping as MapearProdutoContratado for the uncontracted table, so both lists in
    ''' ClienteDto carry Produto objects with identical defaults.
    ''' </summary>
    Private Shared Function MapearProdutoNaoContratado(p As ProdutoNaoContratado) As Produto
        Return New Produto() With {
            .codigoProduto = If(p.Codigo, String.Empty),
            .Nome = If(p.Nome, String.Empty),
            .Icone = If(p.Img, String.Empty),
            .SituacaoProduto = If(p.Status, String.Empty),
            .LinkDownload = If(p.LinkDownload, String.Empty),
            .LinkInformativo = If(p.LinkInformativo, String.Empty),
            .Instalado = If(p.Instalado, 0),
            .MesCancelamento = If(p.MesCancelamento, String.Empty),
            .QuantidadeEmpresas = CInt(If(p.QuantidadeEmpresas, 0D)),
            .MostrarPainel = If(p.MostrarPainel, 0) <> 0,
            .SituacaoContrato = If(p.SituacaoContrato, String.Empty)
        }
    End Function

    ''' <summary>
    ''' Returns the first versao row, or Nothing when the table is empty; the New Versao after the
    ''' Try is only reached syntactically, because TratarExcecao always throws.
    ''' </summary>
    Public Function BuscaVersao() As Versao
        Try
            Using conexao = AbrirConexao()
                Return conexao.QueryFirstOrDefault(Of Versao)("SELECT * FROM versao")
            End Using
        Catch ex As Exception
            TratarExcecao(ex)
        End Try

        Return New Versao
    End Function

    ''' <summary>
    ''' Adiciona colunas ausentes na tabela versao, caso banco antigo.
    ''' Pode ser chamado em startup.
    ''' </summary>
    Public Sub ExecutarMigrationVersao()
        ' Each column is attempted separately, so a failure on one stops the rest; rerunning is
        ' harmless because columns that already exist are skipped.
        Using conn = AbrirConexao()
            AdicionarColunaVersaoSeNaoExistir(conn, "detalhes", "TEXT")
            AdicionarColunaVersaoSeNaoExistir(conn, "tipo_atualizacao", "TEXT")
            AdicionarColunaVersaoSeNaoExistir(conn, "versao_disponivel_nova", "TEXT")
            AdicionarColunaVersaoSeNaoExistir(conn, "url_pacote", "TEXT")
            AdicionarColunaVersaoSeNaoExistir(conn, "data_ultima_verificacao", "TEXT")
            AdicionarColunaVersaoSeNaoExistir(conn, "estimativa_minutos", "INTEGER")
            AdicionarColunaVersaoSeNaoExistir(conn, "release_notes_pendente", "TEXT")
            AdicionarColunaVersaoSeNaoExistir(conn, "versao_notas_exibidas", "TEXT")

        End Using
    End Sub

    ''' <summary>
    ''' Column name and type are interpolated into the ALTER TABLE, so they must come from fixed
    ''' values like those in ExecutarMigrationVersao.
    ''' </summary>
    Private Shared Sub AdicionarColunaVersaoSeNaoExistir(conn As SQLiteConnection, coluna As String, tipo As String)
        Try
            conn.Execute($"ALTER TABLE versao ADD COLUMN {coluna} {tipo}")
        Catch ex As Exception
            ' SQLite lança erro se coluna já existir... ignorado
            If Not ex.Message.ToLowerInvariant().Contains("duplicate column name") Then
                ' Any error other than a duplicate column, for example a missing versao table,
                ' propagates with its original stack trace.
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Obtém o valor atual da coluna versao.versao_notas_exibidas.
    ''' </summary>
    Public Function ObterVersaoNotasExibidas() As String
        Using conn = AbrirConexao()
            ' Yields an empty string both when the table has no row and when the column holds
            ' NULL.
            Return If(conn.ExecuteScalar(Of String)("SELECT versao_notas_exibidas FROM versao LIMIT 1"), String.Empty)
        End Using
    End Function

    ''' <summary>
    ''' Atualiza a coluna versao.versao_notas_exibidas com a versão informada.
    ''' </summary>
    Public Sub GravarVersaoNotasExibidas(versao As String)
        Using conn = AbrirConexao()
            ' No WHERE clause: every row in versao is updated, and with no row nothing is stored.
            conn.Execute("UPDATE versao SET versao_notas_exibidas = @versao", New With {.versao = versao})
        End Using
    End Sub

    ''' <summary>
    ''' Obtém a data da última verificação de atualização do painel.
    ''' </summary>
    Public Function ObterDataUltimaVerificacaoVersao() As String
        Using conn = AbrirConexao()
            ' Returns Nothing when the table is empty or the column is NULL; callers must handle
            ' both.
            Return conn.ExecuteScalar(Of String)("SELECT data_ultima_verificacao FROM versao LIMIT 1")
        End Using
    End Function

    Public Function ObterAtualizacaoPendente() As Versao
        Using conn = AbrirConexao()
            ' Returns Nothing unless tipo_atualizacao holds a non-empty value. Only the four
            ' listed columns are read, so other properties of the returned Versao keep their
            ' defaults.
            Return conn.QueryFirstOrDefault(Of Versao)("SELECT tipo_atualizacao, versao_disponivel_nova, url_pacote, uuid FROM versao WHERE tipo_atualizacao IS NOT NULL AND tipo_atualizacao <> '' LIMIT 1")
        End Using
    End Function

    Public Function ObterReleaseNotesPendente() As Versao
        Using conn = AbrirConexao()
            ' A non-Nothing result only signals that versao_atualizada is 1;
            ' LimparFlagVersaoAtualizada resets the flag to 0 so this returns Nothing afterwards.
            Return conn.QueryFirstOrDefault(Of Versao)("SELECT versao_atualizada FROM versao WHERE versao_atualizada = 1 LIMIT 1")
        End Using
    End Function

    ''' <summary>
    ''' Records a newly found update on every versao row. versao.Versao is stored in
    ''' versao_disponivel_nova, not in the versao column, so the installed version is left as it
    ''' was.
    ''' </summary>
    Public Sub GravarNovaVersaoDisponivel(versao As Versao)
        Using conn = AbrirConexao()
            conn.Execute(
    "UPDATE versao SET tipo_atualizacao        = @TipoAtualizacao,    versao_disponivel_nova  = @VersaoDisponivelNova, url_pacote              = @UrlPacote,           data_ultima_verificacao = @DataUltimaVerificacao",
    New With {
        .TipoAtualizacao = versao.TipoAtualizacao,
        .VersaoDisponivelNova = versao.Versao,
        .UrlPacote = versao.UrlPacote,
        .DataUltimaVerificacao = versao.DataUltimaVerificacao
    })

        End Using
    End Sub

    ''' <summary>
    ''' Clears the three pending-update columns while still recording when the check ran, after
    ''' which ObterAtualizacaoPendente returns Nothing.
    ''' </summary>
    Public Sub LimparVerificacaoPendente(dataVerificacao As String)
        Using conn = AbrirConexao()
            conn.Execute(
        "UPDATE versao SET tipo_atualizacao       = NULL, versao_disponivel_nova = NULL, url_pacote             = NULL, data_ultima_verificacao = @DataVerificacao",
        New With {.DataVerificacao = dataVerificacao})
        End Using
    End Sub

    Public Sub LimparFlagVersaoAtualizada()
        Using conn = AbrirConexao()
            ' Unconditional update of all rows; ObterReleaseNotesPendente stops finding a row once
            ' this runs.
            conn.Execute("UPDATE versao SET versao_atualizada = 0")
        End Using
    End Sub

    Public Function ObterSerialKey() As List(Of ProdutoContratado)
        Using conn = AbrirConexao()
            ' Only the four selected columns are filled in each returned ProdutoContratado; the
            ' others keep their defaults.
            Return conn.Query(Of ProdutoContratado)("SELECT serial_key, nome, status, situacao_contrato FROM produto_contratado", buffered:=True).ToList()
        End Using
    End Function

    ''' <summary>
    ''' Returns every row of any table, with its columns as the DataTable schema; the adapter runs
    ''' the query on the connection opened here.
    ''' </summary>
    Public Function ObterDados(tabela As String) As DataTable
        Dim tabelaDados As New DataTable()
        Using conexao = AbrirConexao()
            Dim consulta As String = $"SELECT * FROM {IdentificadorTabela(tabela)}"
            Using adaptador As New SQLiteDataAdapter(consulta, conexao)
                adaptador.Fill(tabelaDados)
            End Using
        End Using
        Return tabelaDados
    End Function

    Public Function VerificaSeProdutoExiste(nomeTabela As String, produtoCodigo As String) As Boolean
        Using conn = AbrirConexao()
            ' COUNT(*) > 0 turns the match count into a Boolean; the code comparison is exact, not
            ' case-folded.
            Return conn.ExecuteScalar(Of Integer)($"SELECT COUNT(*) FROM {IdentificadorTabela(nomeTabela)} WHERE codigo = @codigo", New With {.codigo = produtoCodigo}) > 0
        End Using
    End Function

    ''' <summary>
    ''' Checks by menu_key plus codigo_produto, whereas DeletaAditivo and RemoveAditivosDuplicados
    ''' key on menu_key plus produto.
    ''' </summary>
    Public Function VerificaSeAditivoExiste(nomeTabela As String, menuKey As String, codigoProduto As String) As Boolean
        Using conn = AbrirConexao()
            Return conn.ExecuteScalar(Of Integer)($"SELECT COUNT(*) FROM {IdentificadorTabela(nomeTabela)} WHERE menu_key = @menuKey AND codigo_produto = @codigoProduto", New With {.menuKey = menuKey, .codigoProduto = codigoProduto}) > 0
        End Using
    End Function

    Public Function VerificarSeProdutoEstaInstalado(nomeProduto As String) As Boolean
        Using conn = AbrirConexao()
            ' Integer? distinguishes no row or a NULL instalado (both Nothing) from a stored 0; if
            ' several rows share the name, the first row returned decides.
            Dim instalado = conn.ExecuteScalar(Of Integer?)("SELECT instalado FROM produto_contratado WHERE LOWER(nome) = @nome", New With {.nome = NormalizarNome(nomeProduto)})
            ' Only a non-null, non-zero value counts as installed.
            Return instalado.HasValue AndAlso instalado.Value <> 0
        End Using
    End Function


    ''' <summary>
    ''' Returns the status text and installed flag together from one query, falling back to an empty
    ''' status and False when no product has that name.
    ''' </summary>
    Public Function VerificarStatusProduto(nomeProduto As String) As (String, Boolean)

        Using conn = AbrirConexao()
            Dim produtoStatus As ProdutoContratado = conn.QueryFirstOrDefault(Of ProdutoContratado)("SELECT status, instalado FROM produto_contratado WHERE LOWER(nome) = @nome", New With {.nome = NormalizarNome(nomeProduto)})
            If produtoStatus IsNot Nothing Then
                ' A NULL status becomes an empty string and a NULL instalado counts as not
                ' installed, matching VerificarSeProdutoEstaInstalado.
                Return (If(produtoStatus.Status, String.Empty), produtoStatus.Instalado.HasValue AndAlso produtoStatus.Instalado.Value <> 0)
            End If
        End Using
        Return (String.Empty, False)
    End Function

    ''' <summary>
    ''' Keeps cliente as a one-row table: all rows are deleted and the DTO inserted. The two
    ''' statements run separately, so an insert failure leaves the table empty.
    ''' </summary>
    Public Sub AtualizarCliente(cliente As ClienteDto)
        Using conn = AbrirConexao()
            conn.Execute("DELETE FROM cliente")
            conn.Execute("INSERT INTO cliente (cnpj_cliente, id_cliente_bririlix, exibir_dados_relatorio, razao_social, cliente_valido, email, senha, numero_serie) VALUES (@CnpjCliente, @IdClienteBririlix, @ExibirDadosRelatorio, @RazaoSocial, @SituacaoCliente, @Email, @Senha, @NumeroSerie)",
                         New With {
                             .CnpjCliente = cliente.CnpjCliente,
                             .IdClienteBririlix = cliente.IdClienteBririlix,
                             .ExibirDadosRelatorio = Convert.ToInt32(cliente.ExibirDadosRelatorio),
                             .RazaoSocial = cliente.RazaoSocial,
                             .SituacaoCliente = cliente.SituacaoCliente,
                             .Email = cliente.Email,
                             .Senha = cliente.Senha,
                             .NumeroSerie = cliente.numeroSerie
                         })
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the single configuration row; a Nothing flag among opt, remoto, vacum, bkp,
    ''' homologacao and sat is stored as 0 rather than NULL.
    ''' </summary>
    Public Sub AtualizarConfiguracao(config As Entity.Configuracao)
        Using conn = AbrirConexao()
            conn.Execute("DELETE FROM configuracao_painel")
            conn.Execute("INSERT INTO configuracao_painel (data_ultimo_acesso, tipo_instalacao, cnpj_cliente, opt, remoto, vacum, bkp, homologacao, sat) VALUES (@DataUltimoAcesso, @TipoInstalacao, @CnpjCliente, @Opt, @Remoto, @Vacum, @Bkp, @Homologacao, @Sat)", New With {
                .DataUltimoAcesso = config.DataUltimoAcesso,
                .TipoInstalacao = config.TipoInstalacao,
                .CnpjCliente = config.CnpjCliente,
                .Opt = If(config.Opt, 0),
                .Remoto = If(config.Remoto, 0),
                .Vacum = If(config.Vacum, 0),
                .Bkp = If(config.Bkp, 0),
                .Homologacao = If(config.Homologacao, 0),
                .Sat = If(config.Sat, 0)
            })
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the single versao row with the values given. Columns not listed, such as
    ''' data_ultima_verificacao, versao_notas_exibidas and the other migration columns, come back as
    ''' their table defaults on the new row.
    ''' </summary>
    Public Sub AtualizarVersaoPainel(versao As Versao)
        Using conn = AbrirConexao()
            conn.Execute("DELETE FROM versao")
            conn.Execute(
"INSERT INTO versao (  id, versao, detalhes, tipo_atualizacao,   url_pacote, uuid) VALUES (  @Id, @Versao, @Detalhes, @TipoAtualizacao,   @UrlPacote, @Uuid)",
New With {
.Id = versao.Id,
.Versao = versao.Versao,
.Detalhes = versao.Detalhes,
.TipoAtualizacao = versao.TipoAtualizacao,
.UrlPacote = versao.UrlPacote,
.Uuid = versao.Uuid
}
)

        End Using
    End Sub

    Public Sub AtualizaVersao(versao As Integer)
        Using conn = AbrirConexao()
            ' Sets versaoPainel on every row of versao; nothing is written when the table is
            ' empty.
            conn.Execute("UPDATE versao SET versaoPainel = @versao", New With {.versao = versao})
        End Using
    End Sub

    ''' <summary>
    ''' Inserts a product into the named table using the shared parameter set; instalado is not
    ''' listed, so it gets the table's default.
    ''' </summary>
    Public Sub AdicionaProduto(produto As Produto, tabela As String)
        Using conn = AbrirConexao()
            conn.Execute($"INSERT INTO {IdentificadorTabela(tabela)} (codigo, nome, img, status, link_download, link_informativo, quantidade_empresas, mes_cancelamento, mostrar_painel, situacao_contrato) " &
                     "VALUES (@Codigo, @Nome, @Img, @Status, @LinkDownload, @LinkInformativo, @QuantidadeEmpresas, @MesCancelamento, @MostrarPainel, @SituacaoContrato)",
                     ParamsProduto(produto))
        End Using
    End Sub

    ''' <summary>
    ''' Updates by codigo every column from ParamsProduto except codigo itself; instalado and
    ''' serial_key are not touched here.
    ''' </summary>
    Public Sub AtualizaProduto(produto As Produto, tabela As String)
        Using conn = AbrirConexao()
            conn.Execute($"UPDATE {IdentificadorTabela(tabela)} SET nome = @Nome, img = @Img, status = @Status, link_download = @LinkDownload, " &
                     "link_informativo = @LinkInformativo, quantidade_empresas = @QuantidadeEmpresas, mes_cancelamento = @MesCancelamento, mostrar_painel = @MostrarPainel, situacao_contrato = @SituacaoContrato WHERE codigo = @Codigo",
                     ParamsProduto(produto))
        End Using
    End Sub

    ''' <summary>
    ''' Shared parameters for AdicionaProduto and AtualizaProduto. produto.Nome must not be Nothing
    ''' because it is trimmed, and MostrarPainel is stored as 0 or 1.
    ''' </summary>
    Private Shared Function ParamsProduto(produto As Produto) As Object
        Return New With {
            .Codigo = produto.codigoProduto,
            .Nome = produto.Nome.Trim(),
            .Img = produto.Icone,
            .Status = produto.SituacaoProduto,
            .LinkDownload = produto.LinkDownload,
            .LinkInformativo = produto.LinkInformativo,
            .QuantidadeEmpresas = produto.QuantidadeEmpresas,
            .MesCancelamento = If(String.IsNullOrEmpty(produto.MesCancelamento), Date.Now.ToString("MM/yyyy"), produto.MesCancelamento),
            .MostrarPainel = Convert.ToInt32(produto.MostrarPainel),
            .SituacaoContrato = produto.SituacaoContrato
        }
    End Function

    Public Sub DeletaProduto(codigo As String, tabela As String)
        Using conn = AbrirConexao()
            ' Removes every row with that exact codigo from the named table.
            conn.Execute($"DELETE FROM {IdentificadorTabela(tabela)} WHERE codigo = @codigo", New With {.codigo = codigo})
        End Using
    End Sub

    Public Sub AtualizaSerial(serialKey As String, nomeProduto As String)
        Using conn = AbrirConexao()
            ' Applies only to produto_contratado and sets the serial on every row whose
            ' lower-cased name matches the normalised name.
            conn.Execute("UPDATE produto_contratado SET serial_key = @serialKey WHERE LOWER(nome) = @nome", New With {.serialKey = serialKey, .nome = NormalizarNome(nomeProduto)})
        End Using
    End Sub

    Public Sub AtualizaInstalacaoProduto(nomeProduto As String, novoStatus As Integer, tabela As String)
        Using conn = AbrirConexao()
            ' Sets instalado for all rows in the named table whose name matches case-insensitively
            ' after trimming the argument.
            conn.Execute($"UPDATE {IdentificadorTabela(tabela)} SET instalado = @status WHERE LOWER(nome) = @nome", New With {.status = novoStatus, .nome = NormalizarNome(nomeProduto)})
        End Using
    End Sub

    Public Sub AtualizaStatusProduto(nomeProduto As String, novoStatus As String, tabela As String)
        Using conn = AbrirConexao()
            ' Same name matching as AtualizaInstalacaoProduto, writing the status text instead.
            conn.Execute($"UPDATE {IdentificadorTabela(tabela)} SET status = @status WHERE LOWER(nome) = @nome", New With {.status = novoStatus, .nome = NormalizarNome(nomeProduto)})
        End Using
    End Sub

    Public Sub AtualizaStatusProdutoContratado(serialKey As String, nomeProduto As String, status As String)
        Using conn = AbrirConexao()
            ' Requires both the name and the exact serial key to match, so a product whose serial
            ' differs keeps its status.
            conn.Execute("UPDATE produto_contratado SET status = @status WHERE LOWER(nome) = @nome AND serial_key = @serialKey", New With {.status = status, .nome = NormalizarNome(nomeProduto), .serialKey = serialKey})
        End Using
    End Sub

    Public Sub AdicionaAditivo(nomeAditivo As String, produto As String, menuKey As String, situacao As String, codigoProduto As String, tabela As String)
        Using conn = AbrirConexao()
            ' Inserts without checking for an existing pair; RemoveAditivosDuplicados can later
            ' collapse repeated menu_key and produto pairs.
            conn.Execute($"INSERT INTO {IdentificadorTabela(tabela)} (nome_aditivo, produto, menu_key, situacao, codigo_produto) " &
                     "VALUES (@NomeAditivo, @Produto, @MenuKey, @Situacao, @CodigoProduto)",
                     New With {.NomeAditivo = nomeAditivo, .Produto = produto, .MenuKey = menuKey, .Situacao = situacao, .CodigoProduto = codigoProduto})
        End Using
    End Sub

    Public Sub DeletaAditivo(menuKey As String, produto As String, tabela As String)
        Using conn = AbrirConexao()
            ' Deletes every row of the named table with that menu_key and produto pair.
            conn.Execute($"DELETE FROM {IdentificadorTabela(tabela)} WHERE menu_key = @menuKey AND produto = @produto", New With {.menuKey = menuKey, .produto = produto})
        End Using
    End Sub

    ''' <summary>
    ''' Any menu_key and produto pair found more than once across both tables is cut down to one
    ''' row: the first of aditivo_contratado, or of aditivo_nao_contratado when the pair is only
    ''' there. For example, one row in aditivo_contratado and one in aditivo_nao_contratado for
    ''' the same pair leaves the aditivo_contratado row. Pairs with a NULL column are grouped
    ''' here, but the equality test in the DELETE never matches NULL, so those rows stay.
    ''' </summary>
    Public Sub RemoveAditivosDuplicados()
        ' UNION ALL keeps duplicates from both tables, so a pair present once in each table still
        ' counts 2 and is reported.
        Dim consultaDuplicados = "SELECT menu_key, produto FROM (" &
                                 "SELECT menu_key, produto FROM aditivo_contratado " &
                                 "UNION ALL " &
                                 "SELECT menu_key, produto FROM aditivo_nao_contratado" &
                                 ") AS combinado " &
                                 "GROUP BY menu_key, produto HAVING COUNT(*) > 1"
        Using conn = AbrirConexao()
            ' Dapper fills the tuple positionally: Item1 is menu_key and Item2 is produto.
            Dim duplicados = conn.Query(Of (String, String))(consultaDuplicados, buffered:=True).ToList()

            For Each duplicado In duplicados
                ' Holds the id kept for the current pair once one table has yielded a row; after
                ' that, later tables keep nothing.
                Dim mantido As Long? = Nothing
                For Each tabela In New String() {"aditivo_contratado", "aditivo_nao_contratado"}
                    ' The first table where the pair exists supplies MIN(id); every later table
                    ' gets Nothing. Example: ids 5 and 9 in aditivo_contratado and 3 in
                    ' aditivo_nao_contratado keep 5, delete 9, then delete 3.
                    Dim manter = If(mantido.HasValue, Nothing, conn.ExecuteScalar(Of Long?)($"SELECT MIN(id) FROM {tabela} WHERE menu_key = @menuKey AND produto = @produto", New With {.menuKey = duplicado.Item1, .produto = duplicado.Item2}))
                    ' IS NOT compares with NULL without giving NULL, so when manter is Nothing the
                    ' condition holds for every non-null id and all rows of the pair in this table
                    ' are deleted.
                    conn.Execute(
                    $"DELETE FROM {tabela} WHERE menu_key = @menuKey AND produto = @produto AND id IS NOT @manter",
                    New With {.menuKey = duplicado.Item1, .produto = duplicado.Item2, .manter = manter}
                )
                    ' Records the kept id only once; when the first table had no row, MIN returned
                    ' Nothing and the next table gets to keep its own lowest id.
                    mantido = If(mantido, manter)
                Next
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Returns 0 when no workstation matches the processor and board pair, because Dapper maps a
    ''' missing scalar to the Integer default.
    ''' </summary>
    Public Function ObterIdWorkstation(processadorId As String, placaMaeId As String) As Integer
        Using conn = AbrirConexao()
            Return conn.ExecuteScalar(Of Integer)(
                "SELECT id FROM workstation WHERE processador_id = @processadorId AND placa_mae_id = @placaMaeId",
                New With {.processadorId = processadorId, .placaMaeId = placaMaeId})
        End Using
    End Function

    Public Function WorkstationTemFavoritosConfigurados(workstationId As Integer) As Boolean
        Using conn = AbrirConexao()
            ' True once at least one favourite row exists for the workstation, even if the
            ' products it points to were removed.
            Return conn.ExecuteScalar(Of Integer)(
                "SELECT COUNT(*) FROM produto_favorito WHERE workstation_id = @workstationId",
                New With {.workstationId = workstationId}) > 0
        End Using
    End Function

    Public Function BuscarNomesFavoritos(workstationId As Integer) As List(Of String)
        Using conn = AbrirConexao()
            ' Favourites are stored as product ids and resolved back to names through
            ' produto_contratado; favourites whose product row is gone are dropped by the inner
            ' join.
            Return conn.Query(Of String)(
                "SELECT pc.nome FROM produto_favorito pf " &
                "INNER JOIN produto_contratado pc ON pf.produto_id = pc.id " &
                "WHERE pf.workstation_id = @workstationId",
                New With {.workstationId = workstationId}).ToList()
        End Using
    End Function


    ''' <summary>
    ''' Replaces the workstation's favourites: the old rows are deleted first, then one insert runs
    ''' per name.
    ''' </summary>
    Public Sub SalvarFavoritos(workstationId As Integer, nomesFavoritos As List(Of String))
        Using conn = AbrirConexao()
            ' Remove favoritos anteriores da workstation
            conn.Execute("DELETE FROM produto_favorito WHERE workstation_id = @workstationId",
                         New With {.workstationId = workstationId})

            ' Insere os novos favoritos selecionados
            For Each nome In nomesFavoritos
                ' Names are matched exactly, without NormalizarNome: a name with no product
                ' inserts nothing, and a name shared by several products inserts one favourite per
                ' product.
                conn.Execute(
                    "INSERT INTO produto_favorito (produto_id, workstation_id) " &
                    "SELECT id, @workstationId FROM produto_contratado WHERE nome = @nome",
                    New With {.workstationId = workstationId, .nome = nome})
            Next
        End Using
    End Sub

    Public Function ListarWorkstations() As List(Of Workstation)
        Using conn = AbrirConexao()
            ' Ordered by id so the list is stable between calls.
            Return conn.Query(Of Workstation)(
                "SELECT * FROM workstation ORDER BY id").ToList()
        End Using
    End Function

    Public Function ObterServidorWorkstation(workstationId As Integer) As Integer
        Using conn = AbrirConexao()
            ' Returns 0 both when the workstation does not exist and when servidor is NULL.
            Return conn.ExecuteScalar(Of Integer)(
                "SELECT servidor FROM workstation WHERE id = @id",
                New With {.id = workstationId})
        End Using
    End Function

    Public Function ObterAdminWorkstation(workstationId As Integer) As Integer
        Using conn = AbrirConexao()
            ' COALESCE turns a NULL admin into 0; a missing workstation also yields 0 through the
            ' Integer default.
            Return conn.ExecuteScalar(Of Integer)(
                "SELECT COALESCE(admin, 0) FROM workstation WHERE id = @id",
                New With {.id = workstationId})
        End Using
    End Function

    Public Sub AtualizarWorkstationRotulo(id As Integer, rotulo As String)
        Using conn = AbrirConexao()
            ' Has no effect when no workstation has that id.
            conn.Execute(
                "UPDATE workstation SET rotulo = @Rotulo WHERE id = @Id",
                New With {.Id = id, .Rotulo = rotulo})
        End Using
    End Sub

    Public Sub AtualizarWorkstationAdmin(id As Integer, admin As Integer)
        Using conn = AbrirConexao()
            conn.Execute(
                "UPDATE workstation SET admin = @Admin WHERE id = @Id",
                New With {.Id = id, .Admin = admin})
        End Using
    End Sub

    ''' <summary>
    ''' Upserts a workstation keyed by the processor and board pair, counting first and then
    ''' inserting or updating. admin is not set on either path.
    ''' </summary>
    Public Sub SalvarWorkstation(processadorId As String, placaMaeId As String, rotulo As String, servidor As Integer)
        Using conn = AbrirConexao()
            Dim count = conn.ExecuteScalar(Of Integer)("SELECT COUNT(*) FROM workstation WHERE processador_id = @processadorId AND placa_mae_id = @placaMaeId",
                                                        New With {.processadorId = processadorId, .placaMaeId = placaMaeId})
            If count = 0 Then
                conn.Execute("INSERT INTO workstation (processador_id, placa_mae_id, rotulo, servidor) VALUES (@ProcessadorId, @PlacaMaeId, @Rotulo, @Servidor)",
                             New With {.ProcessadorId = processadorId, .PlacaMaeId = placaMaeId, .Rotulo = rotulo, .Servidor = servidor})
            Else
                conn.Execute("UPDATE workstation SET rotulo = @Rotulo, servidor = @Servidor WHERE processador_id = @ProcessadorId AND placa_mae_id = @PlacaMaeId",
                             New With {.ProcessadorId = processadorId, .PlacaMaeId = placaMaeId, .Rotulo = rotulo, .Servidor = servidor})
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Counts only links with ativo = 1, so a deactivated serial link reports False.
    ''' </summary>
    Public Function WorkstationTemSerialProduto(workstationId As Integer, nomeProduto As String) As Boolean
        Using conn = AbrirConexao()
            Return conn.ExecuteScalar(Of Integer)("SELECT COUNT(*) FROM workstation_produto wp INNER JOIN produto_contratado pc ON wp.produto_id = pc.id WHERE wp.workstation_id = @workstationId AND LOWER(pc.nome) = @nome AND wp.ativo = 1", New With {.workstationId = workstationId, .nome = NormalizarNome(nomeProduto)}) > 0
        End Using
    End Function

    Public Sub SalvarWorkstationProduto(workstationId As Integer, nomeProduto As String, serial As String)
        Using conn = AbrirConexao()
            ' Inserts one link per contracted product whose name matches, and on an existing
            ' workstation and product pair reactivates it with the new serial and timestamp; with
            ' no matching product nothing is written. The timestamp is formatted year-first so
            ' text ordering follows time.
            conn.Execute("INSERT INTO workstation_produto (workstation_id, produto_id, serial_key, ativo, data_validacao) SELECT @workstationId, pc.id, @serial, 1, @dataValidacao FROM produto_contratado pc WHERE LOWER(pc.nome) = @nome ON CONFLICT(workstation_id, produto_id) DO UPDATE SET serial_key = @serial, ativo = 1, data_validacao = @dataValidacao",
                         New With {.workstationId = workstationId, .nome = NormalizarNome(nomeProduto), .serial = serial, .dataValidacao = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")})
        End Using
    End Sub
    ''' <summary>
    ''' Deletes add-ons whose menu_key is absent from the incoming customer data, one table per
    ''' list.
    ''' </summary>
    Public Sub RemoverMenuKeysAusentes(cliente As ClienteDto)
        If cliente Is Nothing Then Exit Sub

        Using conn = AbrirConexao()
            ' Null MenuKeys are dropped so the list can be expanded safely into the IN clause.
            Dim menuKeysContratados = If(cliente.AditivosContratados Is Nothing, New List(Of String), cliente.AditivosContratados.Where(Function(a) a.MenuKey IsNot Nothing).Select(Function(a) a.MenuKey).ToList())
            Dim menuKeysNaoContratados = If(cliente.AditivosNaoContratados Is Nothing, New List(Of String), cliente.AditivosNaoContratados.Where(Function(a) a.MenuKey IsNot Nothing).Select(Function(a) a.MenuKey).ToList())

            ' An empty list skips the delete, so a customer with no add-ons of a kind never wipes
            ' that table.
            If menuKeysContratados.Any() Then
                ' Dapper expands the list into one parameter per key; rows whose own menu_key is
                ' NULL are not deleted, because NOT IN against NULL is not true.
                conn.Execute("DELETE FROM aditivo_contratado WHERE menu_key NOT IN @menuKeys", New With {.menuKeys = menuKeysContratados})
            End If

            If menuKeysNaoContratados.Any() Then
                conn.Execute("DELETE FROM aditivo_nao_contratado WHERE menu_key NOT IN @menuKeys", New With {.menuKeys = menuKeysNaoContratados})
            End If
        End Using
    End Sub
    Public Function BuscaConfiguracao() As Entity.Configuracao
        Using conn = AbrirConexao()
            ' Returns the first configuration row, or Nothing when the table is empty.
            Return conn.QueryFirstOrDefault(Of Entity.Configuracao)("SELECT * FROM configuracao_painel")
        End Using
    End Function

    ''' <summary>
    ''' Liga ou desliga um parâmetro do BuddyWin (vacum ou bkp) na configuração do painel.
    ''' </summary>
    Public Sub AtualizaParametroConfiguracao(parametro As String, ativo As Boolean)
        ' Lower-cases the name so "VACUM" and "vacum" both select the same column; Nothing becomes
        ' empty and is rejected below.
        Dim coluna = If(parametro, String.Empty).ToLowerInvariant()
        ' Only these two names pass, which is what allows the column name to be interpolated into
        ' the UPDATE.
        If coluna <> "vacum" AndAlso coluna <> "bkp" Then Throw New ArgumentException("Parâmetro desconhecido: " & parametro, NameOf(parametro))
        Using conn = AbrirConexao()
            ' The Boolean is stored as 1 or 0 on every configuration row.
            conn.Execute($"UPDATE configuracao_painel SET {coluna} = @valor", New With {.valor = If(ativo, 1, 0)})
        End Using
    End Sub
End Class
