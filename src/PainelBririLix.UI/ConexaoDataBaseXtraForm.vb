' Manages the list of database connections shown in a DevExpress grid. It loads stored connections
' through Conexao, appends a Portal-RH entry built from a separate configuration, and lets the
' user add, edit or remove entries through dialog forms. Every button handler ends by calling
' CarregaDadosGrid, which rebuilds the columns and data from what BuscaConexao and
' BuscaConexaoPortalRH return. Portal-RH rows are recognised only by the description "Portal-RH"
' and are handled by their own form and by deleting config files, not through Conexao. The shared
' GDContext feeds both Conexao and GeraConfg and decides whether the Portal-RH add button is
' shown.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports System.IO
Imports PainelBririlix.Modelo
Imports PainelBririlix.BLL

Public Class ConexaoDataBaseXtraForm

    ' Estado da aplicação centralizado
    Private ReadOnly _appContext As GDContext = GDContext.Instancia
    Dim conexoes As New List(Of ModeloConexao)
    ''' <summary>
    ''' Built from the same GDContext instance as GeraConfg, so both work against the same
    ''' application state.
    ''' </summary>
    Dim conexao As New Conexao(_appContext)
    Dim GeraConfg As New GeraConfg(_appContext)

    Private Sub ConexaoDataBaseXtraForm_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Aplica o estilo moderno ao formulário
        EstiloFormulario.AplicarEstiloModerno(Me, True)

        ' Estilo dos botões
        EstiloFormulario.EstiloAcento(AdicionarSimpleButton)
        EstiloFormulario.EstiloSecundario(RemoverSimpleButton)
        EstiloFormulario.EstiloSecundario(SimpleButton1)
        EstiloFormulario.EstiloSecundario(SimpleButtonAdicionaPortalRH)

        ' Carrega os dados no grid
        CarregaDadosGrid()

    End Sub

    ''' <summary>
    ''' Called on load and after every add, edit or remove, so it must be repeatable: it clears the
    ''' data source and columns first, so repeated calls do not stack duplicate columns.
    ''' </summary>
    Private Sub CarregaDadosGrid()
        ConexaoGridControl.DataSource = Nothing
        GridView1.Columns.Clear()
        GridView1.OptionsView.ShowGroupPanel = False
        GridView1.OptionsDetail.EnableMasterViewMode = False
        GridView1.OptionsBehavior.Editable = False
        ConexaoGridControl.BringToFront()

        ' Hidden but still bound, so the remove and edit handlers can read the row's Id with
        ' GetRowCellValue.
        Dim colId As New GridColumn With {
            .Caption = "ID",
            .FieldName = "Id",
            .Visible = False
        }
        GridView1.Columns.Add(colId)

        Dim colDescricao As New GridColumn With {
            .Caption = "Descrição",
            .FieldName = "descricao",
            .Visible = True,
            .Width = 190
        }
        GridView1.Columns.Add(colDescricao)

        Dim colServidor As New GridColumn With {
            .Caption = "Servidor",
            .FieldName = "servidor",
            .Visible = True,
            .Width = 150
        }
        GridView1.Columns.Add(colServidor)

        Dim colPorta As New GridColumn With {
        .Caption = "Porta",
        .FieldName = "porta",
        .Visible = True,
        .Width = 95
    }
        GridView1.Columns.Add(colPorta)

        Dim colUsuario As New GridColumn With {
            .Caption = "Usuário",
            .FieldName = "usuario",
            .Visible = True,
            .Width = 100
        }
        GridView1.Columns.Add(colUsuario)

        ' The stored value stays in the row, but GridView1_CustomColumnDisplayText replaces what
        ' is shown with asterisks.
        Dim colSenha As New GridColumn With {
            .Caption = "Senha",
            .FieldName = "senha",
            .Visible = True
        }
        GridView1.Columns.Add(colSenha)

        Dim colBancoDados As New GridColumn With {
            .Caption = "Banco",
            .FieldName = "bancoDados",
            .Visible = True,
            .Width = 192
        }
        GridView1.Columns.Add(colBancoDados)

        ConexaoGridControl.MainView = GridView1
        ConexaoGridControl.ViewCollection.Add(GridView1)

        ConexaoGridControl.Width = 880

        ConexaoGridControl.Dock = DockStyle.Fill

        ' Stored connections come first, and the Portal-RH entry, if any, is appended at the end
        ' of this same list.
        Dim listaConexoes As List(Of ModeloConexao) = conexao.BuscaConexao()

        Dim conexaoPortalRH As ModeloConexaoPortalRH = conexao.BuscaConexaoPortalRH()

        ' The Portal-RH row is added only when its origin database is set. It gets the fixed
        ' description "Portal-RH" and id 1000, and the remove and edit handlers branch on that
        ' description.
        If Not IsNothing(conexaoPortalRH.bancoDadosOrigem) Then
            listaConexoes.Add(New ModeloConexao() With {.descricao = "Portal-RH", .servidor = conexaoPortalRH.servidorOrigem, .dadosConexao = New List(Of DadosConexao) From {New DadosConexao() With {.bancoDados = conexaoPortalRH.bancoDadosOrigem, .porta = conexaoPortalRH.portaOrigem, .senha = conexaoPortalRH.senhaOrigem, .usuario = conexaoPortalRH.usuarioOrigem, .id = 1000}}})
        End If

        ' Clearing the source before assigning the new list makes the grid rebind even when it
        ' already held a list.
        ConexaoGridControl.DataSource = Nothing
        ConexaoGridControl.DataSource = listaConexoes

        SimpleButtonAdicionaPortalRH.Visible = False

        ' The Portal-RH add button shows only if some contracted product has code GD-PORTALRH,
        ' status ATIVO and a non-zero Instalado. All three conditions must hold for the same
        ' product.
        If _appContext.Cliente.ProdutosContratados.Any(Function(p) p.codigoProduto = "GD-PORTALRH" And p.SituacaoProduto = "ATIVO" And p.Instalado <> 0) Then
            SimpleButtonAdicionaPortalRH.Visible = True
        End If

    End Sub

    Private Sub RemoverSimpleButton_Click(sender As Object, e As EventArgs) Handles RemoverSimpleButton.Click

        Dim view As GridView = CType(ConexaoGridControl.MainView, GridView)

        If view.SelectedRowsCount > 0 Then

            If GDMessageBox.Show("Deseja realmente excluir ?", "Painel Gla Data", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                ' Only the first selected row is acted on, even if several are selected.
                Dim rowHandle As Integer = view.GetSelectedRows()(0)

                Dim idConexao As Integer = view.GetRowCellValue(rowHandle, "Id")

                Dim descricao As String = view.GetRowCellValue(rowHandle, "descricao")

                ' Portal-RH is removed by deleting its config.txt in both the Formularios folder
                ' and the FormulariosTray folder. Each delete is guarded by File.Exists, so a
                ' missing file is skipped rather than raising an error.
                If descricao = "Portal-RH" Then

                    Dim arquivoConexao As String = _appContext.DiretorioBuddyWin & "\Formularios\config.txt"

                    Dim arquivoConexaoTray As String = _appContext.DiretorioBuddyWin & "\Formularios\FormulariosTray\config.txt"

                    If File.Exists(arquivoConexao) Then
                        File.Delete(arquivoConexao)
                    End If

                    If File.Exists(arquivoConexaoTray) Then
                        File.Delete(arquivoConexaoTray)
                    End If

                Else


                    'Exclui a conexão no banco
                    conexao.ExcluiConexao(idConexao)


                    For I As Integer = 0 To view.RowCount - 1

                        'Remove a linha pelo Id
                        If CInt(view.GetRowCellValue(I, "Id")) = idConexao Then

                            view.DeleteRow(I)
                            Exit For

                        End If

                    Next

                    ' Runs only after ExcluiConexao, so the config it builds comes after the
                    ' connection has been removed from storage.
                    GeraConfg.CriarOuAdicionarConfig()

                End If

            End If

            ' Reloads the grid whether or not the user confirmed the deletion.
            CarregaDadosGrid()


        Else

            ' Reached when no row is selected, including when the grid is empty.
            GDMessageBox.Show("Não existe bancos cadastrados para realizar a exclusão!", "Painel BririLix", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If

    End Sub

    Private Sub AdicionarSimpleButton_Click(sender As Object, e As EventArgs) Handles AdicionarSimpleButton.Click

        Dim AdicionarDBForm As New AdicionaDataBaseXtraForm()

        ' A new connection is added to the local list only when the dialog returns OK.
        ' CarregaDadosGrid then replaces the grid source in every case.
        If AdicionarDBForm.ShowDialog() = DialogResult.OK Then

            conexoes.Add(AdicionarDBForm.NovaConexao)

            ConexaoGridControl.DataSource = Nothing

            ConexaoGridControl.DataSource = conexoes

        End If

        CarregaDadosGrid()

        ConexaoGridControl.Refresh()

    End Sub

    Private Sub GridView1_CustomColumnDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles GridView1.CustomColumnDisplayText

        ' Null values keep their default text. Any other value is shown as one asterisk per
        ' character, so a 6-character password displays as "******".
        If e.Column.FieldName = "senha" AndAlso e.Value IsNot Nothing Then

            ' Sobrescreve o valor exibido (não altera o dado real)
            e.DisplayText = New String("*"c, e.Value.ToString().Length)

        End If

    End Sub

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click

        'Verifica e atualiza registros
        Dim view As GridView = CType(ConexaoGridControl.MainView, GridView)

        If view.SelectedRowsCount > 0 Then

            Dim rowHandle As Integer = view.GetSelectedRows()(0)

            ' Rebuilds the selected row's connection from its cell values, placing port, user,
            ' password and database inside a single DadosConexao entry for the edit form.
            Dim conexao As New ModeloConexao() With {.Id = view.GetRowCellValue(rowHandle, "Id"),
                .tipoConexao = view.GetRowCellValue(rowHandle, "tipoConexao"),
                .descricao = view.GetRowCellValue(rowHandle, "descricao"),
                .servidor = view.GetRowCellValue(rowHandle, "servidor"),
                .dadosConexao = New List(Of DadosConexao) From {
                    New DadosConexao() With {
                        .porta = view.GetRowCellValue(rowHandle, "porta"),
                        .usuario = view.GetRowCellValue(rowHandle, "usuario"),
                        .senha = view.GetRowCellValue(rowHandle, "senha"),
                        .bancoDados = view.GetRowCellValue(rowHandle, "bancoDados")
                    }
                }
            }

            ' The description decides which edit form opens: Portal-RH uses its own form, and all
            ' other connections use the general one. The dialog result is not checked here.
            If conexao.descricao = "Portal-RH" Then

                Dim AlteraDB As New AdicionaDataBasePortalRHXtraForm() With {.NovaConexao = conexao}

                AlteraDB.ShowDialog()

            Else

                Dim AlteraDB As New AdicionaDataBaseXtraForm() With {.NovaConexao = conexao}
                AlteraDB.ShowDialog()

            End If


        Else

            GDMessageBox.Show("Não existe bancos cadastrados para realizar a alteração!", "Painel BririLix", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If

        ' Runs on both paths, including when nothing was selected, so the grid always reloads
        ' after this button.
        CarregaDadosGrid()

        ConexaoGridControl.Refresh()

    End Sub

    Private Sub SimpleButtonAdicionaPortalRH_Click(sender As Object, e As EventArgs) Handles SimpleButtonAdicionaPortalRH.Click

        Dim AdicionarDBForm As New AdicionaDataBasePortalRHXtraForm()

        ' The Portal-RH configuration is read again only after an OK result. The grid is reloaded
        ' on both outcomes.
        If AdicionarDBForm.ShowDialog() = DialogResult.OK Then

            Dim config As ModeloConexaoPortalRH = conexao.BuscaConexaoPortalRH()

        End If

        CarregaDadosGrid()

    End Sub

End Class
