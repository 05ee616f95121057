' Builds a window listing the products to update, one panel per product holding a status label, a
' selection checkbox, a progress bar and a separator, plus a "select all" box, a database combo
' and a start button. The user checks products and picks a connection, and the start button runs
' each checked product through Atualizacao one at a time. Atualizacao reports back through
' ProgressoAtualizado, and the handler finds the matching panel by the label's Tag and updates its
' bar and text. The produtos list is shared state: each product keeps a reference to its own
' checkbox, and the selection handlers and the update loop read it.
Imports DevExpress.XtraEditors
Imports PainelBririlix.BLL
Imports PainelBririlix.Modelo
Imports PainelBririlix.Modelo.Entity

Public Class AtualizarProdutosXtraForm
    Private ReadOnly _appContext As GDContext = GDContext.Instancia
    ''' <summary>
    ''' Supplied by the caller; the constructor assigns every product a CheckBox, and the handlers
    ''' dereference produto.CheckBox without checks, so that must happen before any handler fires.
    ''' </summary>
    Private produtos As List(Of Produto)

    Private WithEvents chkSelecionarTodos As CheckBox
    ''' <summary>
    ''' Only the last checkbox created in the constructor loop remains here; each product's own box
    ''' is reached through produto.CheckBox.
    ''' </summary>
    Private WithEvents chkSelecionar As CheckBox
    Private progressBar As ProgressBarControl
    Private WithEvents IniciarAtualizacaoSimpleButton As SimpleButton
    Private WithEvents selecionarBancoComboBoxEdit As ComboBoxEdit
    Private WithEvents atualizacao As Global.PainelBririlix.BLL.Atualizacao
    Sub New(ByVal produtos As List(Of Produto), ByVal empresa As String)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.produtos = produtos
        atualizacao = New Global.PainelBririlix.BLL.Atualizacao()
        AddHandler atualizacao.ProgressoAtualizado, AddressOf atualizacao_ProgressoAtualizado

        FlowLayoutPanel1.AutoScroll = True
        FlowLayoutPanel1.Dock = DockStyle.None
        FlowLayoutPanel1.Width = Me.Width - 10
        ' Height grows with the product count, e.g. 4 products give 180 pixels; from 11 products
        ' on it is capped at 450 and AutoScroll takes over.
        FlowLayoutPanel1.Height = CalcularFlow(produtos)
        FlowLayoutPanel1.Padding = New Padding(0)
        FlowLayoutPanel1.Margin = New Padding(0)
        ' Cria o CheckBox "Selecionar Todos" no cabeçalho
        chkSelecionarTodos = New CheckBox() With {
            .Text = "Selecionar Todos",
            .Margin = New Padding(10, 10, 10, 10),
            .Width = 125
        }
        Me.Controls.Add(chkSelecionarTodos)
        chkSelecionarTodos.Location = New Point(10, 10)
        AddHandler chkSelecionarTodos.CheckedChanged, AddressOf chkSelecionarTodos_CheckedChanged


        Me.Controls.Add(FlowLayoutPanel1)
        ' Placed just below the "select all" box so both stay visible above the list.
        FlowLayoutPanel1.Location = New Point(0, chkSelecionarTodos.Bottom + 10)

        selecionarBancoComboBoxEdit = New ComboBoxEdit() With {
            .Location = New Point(160, 10),
            .Width = 300,
            .Text = "Selecione o banco para atualização."
        }
        PreencherComboBox()
        Me.Controls.Add(selecionarBancoComboBoxEdit)

        For Each produto In produtos
            ' What the update downloads, where it extracts and what it calls: the path the main panel starts.
            produto.urlDownloadProduto = produto.LinkDownload
            ' For an executable mapped to C:\App\Foo.exe, extraction goes to C:\App and the
            ' download to Foo.zip under a fixed folder in the user's temp path.
            produto.executavel = New ValidacoesMaquinaLocal(_appContext).MapeaOCaminhoDoExecutavel(produto.Nome)
            produto.pastaDestinoExtrair = IO.Path.GetDirectoryName(produto.executavel)
            produto.pastaDestinoDownload = IO.Path.Combine(IO.Path.GetTempPath(), "BririLixUpdate", IO.Path.GetFileNameWithoutExtension(produto.executavel) & ".zip")

            Dim panel As New Panel() With {.Width = FlowLayoutPanel1.Width - 25, .Height = 50, .Padding = New Padding(0), .Margin = New Padding(0, 0, 0, 0)}

            Dim lbl As New Label()
            lbl.Text = ""
            lbl.AutoSize = True
            lbl.Location = New Point(160, 2)
            ' The Tag holds the product name, which is the key AtualizaStatusEmTela matches
            ' against the name in each progress event.
            lbl.Tag = produto.Nome

            chkSelecionar = New CheckBox() With {.Height = 20, .Width = 125, .Location = New Point(10, 11)}
            chkSelecionar.Text = produto.Nome
            produto.CheckBox = chkSelecionar
            AddHandler chkSelecionar.CheckedChanged, AddressOf chkSelecionar_CheckedChanged

            ' A new local bar per product; it shadows the form-level progressBar field.
            Dim progressBar As New ProgressBarControl() With {.Width = 300, .Height = 15, .Location = New Point(160, 20)}
            progressBar.EditValue = 0


            Dim separator As New SeparatorControl() With {
                .Location = New Point(25, 35),
                .Width = 500,
                .Height = 20,
                .LineOrientation = Orientation.Horizontal,
                .LineAlignment = Alignment.Center
            }

            ' The order of these Add calls fixes the child indexes: label 0, checkbox 1, progress
            ' bar 2, separator 3. AtualizaStatusEmTela reads the label and the bar by index, so
            ' reordering breaks it.
            panel.Controls.Add(lbl)
            panel.Controls.Add(chkSelecionar)
            panel.Controls.Add(progressBar)
            panel.Controls.Add(separator)
            FlowLayoutPanel1.Controls.Add(panel)

        Next

        ' Cria o botão IniciarAtualizacaoSimpleButton
        IniciarAtualizacaoSimpleButton = New SimpleButton() With {
            .Text = "Iniciar Atualização",
            .Width = 150,
            .Height = 30,
            .Image = Me.ImageCollection1.Images(0),
            .Enabled = False
        }
        Me.Controls.Add(IniciarAtualizacaoSimpleButton)
        ' Right-aligned 15 pixels from the client edge, 10 pixels under the product list.
        IniciarAtualizacaoSimpleButton.Location = New Point(Me.ClientSize.Width - IniciarAtualizacaoSimpleButton.Width - 15, FlowLayoutPanel1.Bottom + 10)

        ' Ajusta a altura do formulário com base no conteúdo
        Me.Height = Math.Min(FlowLayoutPanel1.Height + chkSelecionarTodos.Height + IniciarAtualizacaoSimpleButton.Height + 70, 700)
        Me.Text = empresa
        Me.MinimizeBox = True
    End Sub

    ''' <summary>
    ''' Allots 45 pixels per product, capped at 450; an empty list yields 0.
    ''' </summary>
    Public Function CalcularFlow(produtos As List(Of Produto)) As Integer
        Dim itemSize As Integer = produtos.Count * 45
        If itemSize > 450 Then
            Return 450
        End If
        Return itemSize
    End Function
    Private Sub PreencherComboBox()

        ' Obtendo os bancos disponíveis
        Dim bancos As List(Of ModeloConexao) = ObterBancos()

        ' Preenchendo a ComboBox
        For Each banco As ModeloConexao In bancos
            ' Only the description is stored. ProcessarProdutosSequencialmente later finds the
            ' connection by this text, so with duplicate descriptions the first match wins.
            selecionarBancoComboBoxEdit.Properties.Items.Add(banco.descricao)
        Next
    End Sub

    Private Function ObterBancos() As List(Of ModeloConexao)

        ' Inicializando lista
        Dim bancos As New List(Of ModeloConexao)()

        ' Buscando as conexões cadastradas
        Dim bll As New Conexao()
        ' Replaces the empty list created above with the stored connections.
        bancos = bll.BuscaConexao()

        Return bancos
    End Function
    Private Sub chkSelecionarTodos_CheckedChanged(sender As Object, e As EventArgs)
        Dim todosMarcados As Boolean = chkSelecionarTodos.Checked

        ' Suspende eventos de verificação de todos antes de marcar/desmarcar
        For Each produto As Produto In produtos
            ' Detaching first stops each Checked assignment below from running
            ' chkSelecionar_CheckedChanged. That handler would otherwise rewrite the "select all"
            ' box while it is still being applied.
            RemoveHandler produto.CheckBox.CheckedChanged, AddressOf chkSelecionar_CheckedChanged
        Next
        ' Atualiza o estado dos CheckBoxes dentro dos Paneis
        For Each ctrl As Control In FlowLayoutPanel1.Controls
            If TypeOf ctrl Is Panel Then
                For Each childCtrl As Control In ctrl.Controls
                    If TypeOf childCtrl Is CheckBox Then
                        DirectCast(childCtrl, CheckBox).Checked = todosMarcados
                    End If
                Next
            End If
        Next
        For Each produto As Produto In produtos
            AddHandler produto.CheckBox.CheckedChanged, AddressOf chkSelecionar_CheckedChanged
        Next
        ' Runs once after the batch instead of once per box.
        bloqueiaIniciarAtualizacao()
    End Sub

    ''' <summary>
    ''' Keeps "select all" in step with the individual boxes. Unchecking any box clears it, and
    ''' checking one sets it only when every product is checked. Its handler is detached around each
    ''' assignment so the change does not cascade back to all boxes.
    ''' </summary>
    Private Sub chkSelecionar_CheckedChanged(sender As Object, e As EventArgs)
        Dim checkbox As CheckBox = DirectCast(sender, CheckBox)
        ' Desmarca o checkbox "Selecionar Todos" se algum checkbox for desmarcado
        If Not checkbox.Checked Then
            RemoveHandler chkSelecionarTodos.CheckedChanged, AddressOf chkSelecionarTodos_CheckedChanged
            chkSelecionarTodos.Checked = False
            AddHandler chkSelecionarTodos.CheckedChanged, AddressOf chkSelecionarTodos_CheckedChanged
        Else
            Dim todosMarcados As Boolean = produtos.All(Function(p) p.CheckBox.Checked)
            RemoveHandler chkSelecionarTodos.CheckedChanged, AddressOf chkSelecionarTodos_CheckedChanged
            chkSelecionarTodos.Checked = todosMarcados
            AddHandler chkSelecionarTodos.CheckedChanged, AddressOf chkSelecionarTodos_CheckedChanged
        End If
        bloqueiaIniciarAtualizacao()
    End Sub

    Private Sub bloqueiaIniciarAtualizacao()
        Dim itensSelecionados As Boolean = produtos.Any(Function(produto) produto.CheckBox.Checked)
        ' And binds tighter than Or, so the button is enabled when at least one product is checked
        ' and either a database is chosen, or the combo has no entries and the client serial
        ' number equals "150".
        If selecionarBancoComboBoxEdit.SelectedIndex > -1 And itensSelecionados Or
                itensSelecionados And selecionarBancoComboBoxEdit.Properties.Items().Count = 0 And _appContext.Cliente.numeroSerie.Equals("150") Then
            IniciarAtualizacaoSimpleButton.Enabled = True
        Else
            IniciarAtualizacaoSimpleButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The event may arrive on a worker thread. Invoke re-enters this same method on the UI thread
    ''' and blocks until it returns, so controls are only touched there.
    ''' </summary>
    Private Sub atualizacao_ProgressoAtualizado(nomeProduto As String, progresso As Integer, processo As String) Handles atualizacao.ProgressoAtualizado
        ' Garante que a atualização da UI ocorra na thread principal
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of String, Integer, String)(AddressOf atualizacao_ProgressoAtualizado), nomeProduto, progresso, processo)
        Else
            ' Atualiza a barra de progresso do produto correspondente
            AtualizaStatusEmTela(nomeProduto, progresso, processo)
        End If
    End Sub

    ''' <summary>
    ''' Walks the panels until the label Tag equals the product name. For ("X", 40, "DOWNLOAD") the
    ''' bar goes to 40 and the label reads "Baixando : 40%". Any other process text is shown as is.
    ''' </summary>
    Private Sub AtualizaStatusEmTela(nomeProduto As String, progresso As Integer, processo As String)
        ' Encontra o label correspondente ao produto pelo nome
        For Each ctrl As Control In FlowLayoutPanel1.Controls
            If TypeOf ctrl Is Panel Then
                Dim panel As Panel = DirectCast(ctrl, Panel)
                Dim lbl As Label = DirectCast(panel.Controls(0), Label)

                If lbl.Tag = nomeProduto Then
                    ' Encontra a barra de progresso do produto correspondente
                    Dim progressBar As ProgressBarControl = DirectCast(panel.Controls(2), ProgressBarControl)
                    progressBar.EditValue = progresso
                    ' Atualiza o status de acordo com o estado do produto
                    If processo.Equals("DOWNLOAD") Then
                        lbl.Text = "Baixando : " & progresso.ToString() & "%"
                    ElseIf processo.Equals("EXTRACAO") Then
                        lbl.Text = "Extraindo : " & progresso.ToString() & "%"
                    Else
                        lbl.Text = processo
                    End If

                    ' Verifica se o processo foi concluído e ajusta conforme necessário
                    If progresso = 100 And processo.Equals("EXTRACAO") Then
                        ' The first product to reach 100% extraction disables every product
                        ' checkbox and "select all", freezing the selection for the rest of the
                        ' run.
                        DesabilitarCheckboxes()
                    End If

                    Exit For
                End If
            End If
        Next
    End Sub

    Private Sub DesabilitarCheckboxes()
        For Each ctrl As Control In FlowLayoutPanel1.Controls
            If TypeOf ctrl Is Panel Then
                Dim panel As Panel = DirectCast(ctrl, Panel)

                For Each panelCtrl As Control In panel.Controls
                    If TypeOf panelCtrl Is CheckBox Then
                        Dim cb As CheckBox = DirectCast(panelCtrl, CheckBox)
                        cb.Enabled = False
                        chkSelecionarTodos.Enabled = False

                    End If
                Next
            End If
        Next
    End Sub

    Private Sub selecionarBancoComboBoxEdit_SelectedIndexChanged(sender As Object, e As EventArgs) _
    Handles selecionarBancoComboBoxEdit.SelectedIndexChanged
        bloqueiaIniciarAtualizacao()
    End Sub
    ''' <summary>
    ''' The choice is persisted on each toggle, including the one made when Load sets the value.
    ''' </summary>
    Private Sub VacumCheckEdit_CheckedChanged(sender As Object, e As EventArgs) Handles VacumCheckEdit.CheckedChanged
        Dim bllGravaParametros As GravaParametrosBuddyWin = New GravaParametrosBuddyWin()
        bllGravaParametros.GravaParametrosBuddyWin("vacum", VacumCheckEdit.Checked)
    End Sub
    ''' <summary>
    ''' Same immediate persistence as the vacuum option, under the "bkp" key.
    ''' </summary>
    Private Sub BackupCheckEdit_CheckedChanged(sender As Object, e As EventArgs) Handles BackupCheckEdit.CheckedChanged
        Dim bllGravaParametros As GravaParametrosBuddyWin = New GravaParametrosBuddyWin()
        bllGravaParametros.GravaParametrosBuddyWin("bkp", BackupCheckEdit.Checked)
    End Sub
    Private Sub AtualizarProdutosXtraForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        EstiloFormulario.AplicarEstiloModerno(Me, True)

        If IniciarAtualizacaoSimpleButton IsNot Nothing Then
            EstiloFormulario.EstiloAcento(IniciarAtualizacaoSimpleButton)
        End If

        Dim bllGravaParametros As GravaParametrosBuddyWin = New GravaParametrosBuddyWin()
        ' Restores the saved options. Assigning Checked here raises the handlers above, which
        ' write the same values back.
        Dim configuracao As Global.PainelBririlix.Modelo.Entity.Configuracao = bllGravaParametros.BuscaParametrosBuddyWin
        Me.VacumCheckEdit.Checked = configuracao?.Vacum
        Me.BackupCheckEdit.Checked = configuracao?.Bkp
    End Sub

    ''' <summary>
    ''' Visits every product but only processes the checked ones, awaiting each update before
    ''' starting the next. The connection list is fetched again per product, and bancoAtualizacao is
    ''' set only when a description matches the combo's value. An exception is shown in a message
    ''' box and the loop carries on with the next product.
    ''' </summary>
    Private Async Function ProcessarProdutosSequencialmente() As System.Threading.Tasks.Task
        For i As Integer = 0 To produtos.Count - 1
            Dim produto As Produto = produtos(i) ' Captura o produto da lista com base no índice
            Dim bll As New Conexao()
            Dim lstConexao As List(Of ModeloConexao) = bll.BuscaConexao()
            produto.form = Me
            Dim conexaoAtualizacao = lstConexao.Where(Function(c) c.descricao = selecionarBancoComboBoxEdit.EditValue).ToList()
            If conexaoAtualizacao.Count > 0 Then
                produto.bancoAtualizacao = conexaoAtualizacao(0)
            End If
            If produto.CheckBox.Checked Then
                ' Unchecking marks the product as taken, so it is not processed again in this run.
                produto.CheckBox.Checked = False
                ' Unchecking runs bloqueiaIniciarAtualizacao, which would enable the button again while
                ' other products are still checked.
                Me.IniciarAtualizacaoSimpleButton.Enabled = False
                Try
                    Await atualizacao.DownloadEAtualizarProgresso(produto)
                Catch ex As Exception
                    GDMessageBox.Show(ex.Message, "Painel Zentevo Data", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        Next
    End Function

    Private Async Sub IniciarAtualizacaoSimpleButton_Click(sender As Object, e As EventArgs) Handles IniciarAtualizacaoSimpleButton.Click
        For i As Integer = 0 To produtos.Count - 1
            ' Copies both option boxes onto every product, checked or not, before asking for
            ' confirmation.
            produtos(i).NoBkp = BackupCheckEdit.Checked
            produtos(i).NoVacuum = VacumCheckEdit.Checked
        Next
        If GDMessageBox.Show("Deseja continuar? Uma vez iniciado este procedimento, não será mais possível interrompê-lo.",
                                 "Painel Galbenor Data", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' Disabled before the await so a second click cannot start a parallel run while
            ' updates are in progress.
            Me.IniciarAtualizacaoSimpleButton.Enabled = False
            Await ProcessarProdutosSequencialmente()

            GDMessageBox.Show("Atualização concluída!", "Painel Galbenor Data", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub


End Class
