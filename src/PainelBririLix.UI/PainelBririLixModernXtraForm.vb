Imports DevExpress.XtraEditors
Imports PainelBririlix.BLL
Imports PainelBririlix.Modelo

''' <summary>
''' Painel principal: os produtos contratados que o cliente mostra no painel, lado a lado num
''' carrossel, com nome e situação. Um clique abre o produto; fora do servidor, a workstation
''' precisa antes de um serial validado para aquele produto. Fechar o painel encerra o programa.
''' </summary>
Public Class PainelBririLixModernXtraForm
    Inherits XtraForm

    ''' <summary>
    ''' Card size in pixels. The carousel is the card height plus 24 pixels tall, which leaves room
    ''' under a single row of cards.
    ''' </summary>
    Private Const LARGURA_CARTAO As Integer = 180
    Private Const ALTURA_CARTAO As Integer = 100

    ''' <summary>
    ''' Both validators get the shared singleton context, so they see the workstation and client
    ''' that Programa stored in it at start.
    ''' </summary>
    Private ReadOnly _appContext As GDContext = GDContext.Instancia
    Private ReadOnly _validacao As New Validacao(_appContext)
    Private ReadOnly _validacaoLocal As New ValidacoesMaquinaLocal(_appContext)

    Friend ReadOnly CarrosselPanel As New FlowLayoutPanel()
    Friend ReadOnly SerialPanelControl As New PanelControl()
    Private ReadOnly SerialLabelControl As New LabelControl()
    Friend ReadOnly SerialTextEdit As New TextEdit()
    Friend WithEvents ValidarSerialSimpleButton As New SimpleButton()

    ' O produto clicado que espera o serial desta workstation.
    Private _produtoAguardandoSerial As Produto

    ''' <summary>
    ''' O painel com um cartão por produto contratado de GDContext.Cliente marcado em MostrarPainel.
    ''' </summary>
    Public Shared Function CriarComCarrossel() As PainelBririLixModernXtraForm
        ' The constructor builds nothing, so the layout is placed first and the cards are added
        ' afterwards. A form made with New alone stays empty.
        Dim painel As New PainelBririLixModernXtraForm()
        painel.MontarTela()
        painel.CarregarProdutos()
        Return painel
    End Function

    Private Sub MontarTela()
        Text = "Painel BririLix"
        ClientSize = New Size(640, 200)
        MaximizeBox = False

        CarrosselPanel.Location = New Point(16, 8)
        CarrosselPanel.Size = New Size(608, ALTURA_CARTAO + 24)
        ' WrapContents False keeps every card on one row, and AutoScroll scrolls sideways once the
        ' cards are wider than 608 pixels. For example, four 180-pixel cards plus their margins
        ' are wider than that.
        CarrosselPanel.WrapContents = False
        CarrosselPanel.AutoScroll = True

        SerialLabelControl.Location = New Point(8, 8)
        SerialTextEdit.Location = New Point(8, 28)
        SerialTextEdit.Width = 400
        ValidarSerialSimpleButton.Text = "Validar serial"
        ValidarSerialSimpleButton.Location = New Point(420, 26)
        ValidarSerialSimpleButton.Size = New Size(120, 24)
        SerialPanelControl.Location = New Point(16, 136)
        SerialPanelControl.Size = New Size(608, 60)
        SerialPanelControl.Controls.Add(SerialLabelControl)
        SerialPanelControl.Controls.Add(SerialTextEdit)
        SerialPanelControl.Controls.Add(ValidarSerialSimpleButton)
        ' Stays hidden until a clicked product needs a serial; AbrirProduto shows it.
        SerialPanelControl.Visible = False

        Controls.Add(CarrosselPanel)
        Controls.Add(SerialPanelControl)

        EstiloFormulario.AplicarEstiloModerno(Me, True)
        EstiloFormulario.EstiloAcento(ValidarSerialSimpleButton)
    End Sub

    Private Sub CarregarProdutos()
        ' If the context has no client or no contracted list, the panel shows no cards instead of
        ' failing.
        Dim produtos = If(_appContext.Cliente?.ProdutosContratados, New List(Of Produto))

        For Each produto In produtos.Where(Function(p) p.MostrarPainel)
            ' Tag carries the product, so the one shared click handler knows which card was
            ' clicked.
            Dim cartao As New SimpleButton() With {
                .Text = produto.Nome & Environment.NewLine & "Situação: " & produto.SituacaoProduto,
                .Size = New Size(LARGURA_CARTAO, ALTURA_CARTAO),
                .Tag = produto
            }
            EstiloFormulario.EstiloSecundario(cartao)
            AddHandler cartao.Click, AddressOf ProdutoSimpleButton_Click
            CarrosselPanel.Controls.Add(cartao)
        Next
    End Sub

    Private Sub ProdutoSimpleButton_Click(sender As Object, e As EventArgs)
        AbrirProduto(DirectCast(DirectCast(sender, Control).Tag, Produto))
    End Sub

    Private Sub AbrirProduto(produto As Produto)
        ' The server workstation opens any product directly. Any other workstation needs a serial
        ' already saved for that product name. Without one, the product is kept as pending, the
        ' serial box is cleared and focused, and nothing starts.
        If Not _validacao.EhWorkstationServidor() AndAlso Not _validacao.WorkstationTemSerialProduto(produto.Nome) Then
            _produtoAguardandoSerial = produto
            SerialLabelControl.Text = $"Informe o serial de {produto.Nome} para esta estação:"
            SerialTextEdit.Text = String.Empty
            SerialPanelControl.Visible = True
            SerialTextEdit.Focus()
            Exit Sub
        End If

        IniciarExecutavel(produto)
    End Sub

    Private Sub ValidarSerialSimpleButton_Click(sender As Object, e As EventArgs) Handles ValidarSerialSimpleButton.Click
        ' Clicking another product without a serial replaces the pending one, so the serial is
        ' checked against the last product clicked.
        Dim produto = _produtoAguardandoSerial
        If produto Is Nothing Then Exit Sub

        Dim serial = SerialTextEdit.Text.Trim()
        ' The trimmed serial is what gets validated and later saved. On failure the panel stays
        ' open with the message, so the user can correct the serial and retry.
        Dim resultado = _validacao.ValidarSerialParaAbertura(serial, produto.Nome)
        If Not resultado.Sucesso Then
            GDMessageBox.Show(resultado.Mensagem, "Painel BririLix", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' The serial is stored only after a successful validation. Then the pending product is
        ' cleared and the panel hidden before the executable starts.
        _validacao.SalvarSerialWorkstationProduto(produto.Nome, serial)
        _produtoAguardandoSerial = Nothing
        SerialPanelControl.Visible = False
        IniciarExecutavel(produto)
    End Sub

    Private Sub IniciarExecutavel(produto As Produto)
        Dim caminho = _validacaoLocal.MapeaOCaminhoDoExecutavel(produto.Nome)
        ' If the mapped file is missing, the user gets a warning and no process is started.
        If Not IO.File.Exists(caminho) Then
            GDMessageBox.Show($"O executável de {produto.Nome} não foi encontrado em {caminho}.", "Painel BririLix",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' The working directory is the executable's own folder, so relative paths used by the
        ' product resolve there. UseShellExecute False starts the file itself rather than going
        ' through the shell.
        Process.Start(New ProcessStartInfo(caminho) With {
            .WorkingDirectory = IO.Path.GetDirectoryName(caminho),
            .UseShellExecute = False
        })
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Closing this panel ends the whole application, even when the login form opened it.
        Application.Exit()
    End Sub

End Class
