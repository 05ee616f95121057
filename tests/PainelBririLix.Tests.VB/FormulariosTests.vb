Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports PainelBririlix.BLL
Imports PainelBririlix.BLL.VerificacaoVersaoService
Imports PainelBririlix.Modelo
Imports PainelBririLix.UI
Imports Xunit

''' <summary>
''' As telas do painel WinForms que nada no programa abre, mostradas como um chamador faria (pelo
''' construtor, sob o Xvfb) e usadas pelos seus próprios botões.
''' </summary>
<Collection("Painel")>
Public Class FormulariosTests
    Implements IDisposable

    ''' <summary>
    ''' Login of one of the accounts the API fixture serves. A successful ValidaUsuarioAPI with it
    ''' loads GDContext.Instancia.Cliente.
    ''' </summary>
    Private Const Email As String = "contato@escritorioexemplo.com.br", Senha As String = "exemplo123"
    Private ReadOnly _buddyWin As String = GDContext.Instancia.DiretorioBuddyWin
    ''' <summary>
    ''' The two Portal RH config files. They are written with identical content and expected to stay
    ''' identical.
    ''' </summary>
    Private ReadOnly _formularios As String() = {Path.Combine(_buddyWin, "Formularios", "config.txt"), Path.Combine(_buddyWin, "Formularios", "FormulariosTray", "config.txt")}

    Public Sub New(ambiente As Ambiente)
        Ambiente.NovoBanco()
    End Sub

    ''' <summary>
    ''' Runs after each test. ToList copies Application.OpenForms first, because disposing a form
    ''' removes it from that collection while the loop is running. The config files are then deleted
    ''' so the next test starts without them.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Dispose()
        Next
        For Each arquivo In _formularios.Concat({Path.Combine(_buddyWin, "config.txt")})
            If File.Exists(arquivo) Then File.Delete(arquivo)
        Next
    End Sub

#Region "Apoio"
    Private Shared Function Controles(raiz As Control) As IEnumerable(Of Control)
        ' Depth-first and recursive, with each parent listed before its children. For example, a
        ' form holding a panel that holds a button yields the panel, then the button.
        Return raiz.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Controles(c)))
    End Function

    Private Shared Function Campo(Of T As Control)(raiz As Control, nome As String) As T
        ' First throws when no control of type T has the name, which fails the test at that point.
        Return Controles(raiz).OfType(Of T)().First(Function(c) c.Name = nome)
    End Function

    Private Shared Function Textos(raiz As Control) As List(Of String)
        Return Controles(raiz).OfType(Of Label)().Select(Function(l) l.Text).ToList()
    End Function

    ''' <summary>Clica o botão de nome ou texto dado.</summary>
    Private Shared Sub Clicar(raiz As Control, botao As String)
        ' Matches the button by Name or by Text with "&" mnemonic markers removed, so "&OK"
        ' matches "OK". Focusing first moves focus as a real click would, so the previously
        ' focused editor's leave and validation events run before the click.
        Dim alvo = Controles(raiz).OfType(Of Button)().First(Function(b) b.Name = botao OrElse b.Text.Replace("&", "") = botao)
        alvo.Focus()
        alvo.PerformClick()
    End Sub

    Private Shared Sub Preencher(raiz As Control, ParamArray campos As String())
        ' campos holds name/value pairs. An odd count makes the last campos(i + 1) throw
        ' IndexOutOfRangeException.
        For i = 0 To campos.Length - 1 Step 2
            Campo(Of Control)(raiz, campos(i)).Text = campos(i + 1)
        Next
    End Sub

    Private Shared Function Mostrar(Of T As Form)(form As T) As T
        ' Shows the form without blocking. DoEvents then processes the queued Load and Shown
        ' messages, so the controls are filled in before the test inspects them.
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' Pumps messages every 10 ms until the condition holds or time runs out. The final assert
    ''' checks the condition once more, so a condition that turns true at the very end still passes.
    ''' </summary>
    Friend Shared Sub Esperar(condicao As Func(Of Boolean), Optional segundos As Integer = 60)
        Dim limite = Date.Now.AddSeconds(segundos)
        While Not condicao() AndAlso Date.Now < limite
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Assert.True(condicao(), "tempo esgotado")
    End Sub

    ''' <summary>Põe o stand-in do executável de um produto no caminho dado.</summary>
    Friend Shared Sub CopiarExecutavel(destino As String)
        ' Takes the build configuration name from the folder two levels up, for example "Debug"
        ' from bin/Debug/net48. This lets the test pick the executable built with the same
        ' configuration.
        Dim configuracao = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory).Parent.Name
        Directory.CreateDirectory(Path.GetDirectoryName(destino))
        ' Overwrite is True so a later copy replaces a file the test has broken on purpose.
        File.Copy(Path.Combine(Ambiente.Raiz, "stubs", "ExecutavelProduto", "bin", configuracao, "net48", "ExecutavelProduto.exe"), destino, True)
    End Sub

    Private Shared Function NovaConexao(descricao As String, banco As String) As ModeloConexao
        Return New ModeloConexao With {.tipoConexao = 1, .descricao = descricao, .servidor = "localhost",
            .dadosConexao = New List(Of DadosConexao) From {New DadosConexao With {.porta = "5432", .usuario = "postgres", .senha = "segredo", .bancoDados = banco}}}
    End Function

    ''' <summary>
    ''' Writes an ORIGEM line and a DESTINO line to both Portal RH config files.
    ''' </summary>
    Private Sub EscreverConfigPortalRH()
        For Each arquivo In _formularios
            Directory.CreateDirectory(Path.GetDirectoryName(arquivo))
            File.WriteAllLines(arquivo, {"|conexao=ORIGEM|server=srv1|porta=5433|usuario=u1|senha=s1|bancodados=folha",
                                         "|conexao=DESTINO|server=srv2|porta=5434|usuario=u2|senha=s2|bancodados=portal|driver=1"})
        Next
    End Sub

    ''' <summary>
    ''' Enquanto existir, passa a <c>resposta</c> cada janela modal do tipo dado que se abrir (uma
    ''' vez cada) e guarda o texto de cada GDMessageBox.
    ''' </summary>
    Friend NotInheritable Class Modais
        Implements IDisposable
        ''' <summary>
        ''' A Windows Forms timer ticks on the UI thread. It therefore fires inside a modal dialog's
        ''' message loop and during Esperar's DoEvents, checking every 30 ms.
        ''' </summary>
        Private ReadOnly _timer As New Windows.Forms.Timer With {.Interval = 30}
        ''' <summary>
        ''' HashSet.Add returns False for a form already seen. This way each modal is answered only
        ''' once, even if it is still visible on the next tick.
        ''' </summary>
        Private ReadOnly _vistas As New HashSet(Of Form)
        Public ReadOnly Mensagens As New List(Of String)

        Public Sub New(resposta As Action(Of Form), Optional tipo As Type = Nothing)
            tipo = If(tipo, GetType(GDMessageBox))
            AddHandler _timer.Tick, Sub()
                                        ' The list is copied before any response is made, because
                                        ' answering closes forms and changes OpenForms.
                                        For Each form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible AndAlso tipo.IsInstanceOfType(f) AndAlso _vistas.Add(f)).ToList()
                                            ' The recorded message text joins the texts of the
                                            ' box's direct Label children.
                                            If TypeOf form Is GDMessageBox Then Mensagens.Add(String.Join("", form.Controls.OfType(Of Label)().Select(Function(l) l.Text)))
                                            resposta(form)
                                        Next
                                    End Sub
            _timer.Start()
        End Sub

        ''' <summary>Responde a cada caixa com o primeiro destes botões que ela tiver.</summary>
        Public Sub New(ParamArray botoes As String())
            ' Clicks the first listed text that the box has as a button. For example,
            ' Modais("Sim", "OK") answers a confirmation with Sim and a notice with OK. If none
            ' match, First throws inside the tick.
            Me.New(Sub(f) Clicar(f, botoes.First(Function(b) Controles(f).OfType(Of Button)().Any(Function(x) x.Text = b))))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Disposing the timer stops the answers; any dialog opened afterwards stays open.
            _timer.Dispose()
        End Sub
    End Class
#End Region

    ''' <summary>
    ''' Each row gives the buttons, the icon, the button texts expected from right to left, the
    ''' button to click, the expected result, the header RGB, and whether the header shows a glyph.
    ''' The RetryCancel row expects a single OK button.
    ''' </summary>
    <Theory>
    <InlineData(MessageBoxButtons.OK, MessageBoxIcon.None, "OK", "OK", DialogResult.OK, "30,42,58", False)>
    <InlineData(MessageBoxButtons.OKCancel, MessageBoxIcon.Information, "Cancelar OK", "Cancelar", DialogResult.Cancel, "30,42,58", True)>
    <InlineData(MessageBoxButtons.YesNo, MessageBoxIcon.Question, "Não Sim", "Sim", DialogResult.Yes, "30,42,58", True)>
    <InlineData(MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning, "Cancelar Não Sim", "Não", DialogResult.No, "175,96,26", True)>
    <InlineData(MessageBoxButtons.RetryCancel, MessageBoxIcon.Error, "OK", "OK", DialogResult.OK, "165,45,35", True)>
    Public Sub GDMessageBoxBotoesIconesEResposta(botoes As MessageBoxButtons, icone As MessageBoxIcon, esperados As String, clicado As String,
                                                 resultado As DialogResult, corCabecalho As String, comGlifo As Boolean)
        Dim vistos As String = Nothing, cor As String = Nothing, glifos As Integer
        Using New Modais(Sub(f)
                             ' Buttons are sorted by Left in descending order, so "Cancelar Não
                             ' Sim" means Cancelar is the rightmost button.
                             vistos = String.Join(" ", f.Controls.OfType(Of Button)().OrderByDescending(Function(b) b.Left).Select(Function(b) b.Text))
                             ' The header is found as the Panel that is 52 pixels high. The glyph
                             ' count is all its children but one.
                             Dim cabecalho = f.Controls.OfType(Of Panel)().First(Function(p) p.Height = 52)
                             cor = $"{cabecalho.BackColor.R},{cabecalho.BackColor.G},{cabecalho.BackColor.B}"
                             glifos = cabecalho.Controls.Count - 1
                             Clicar(f, clicado)
                         End Sub)
            ' Show blocks in its modal loop. The timer answers from inside that loop, so Show
            ' returns the result of the clicked button.
            Assert.Equal(resultado, GDMessageBox.Show("Texto da mensagem", "Título", botoes, icone))
        End Using

        Assert.Equal(esperados, vistos)
        Assert.Equal(corCabecalho, cor)
        Assert.Equal(If(comGlifo, 1, 0), glifos)
    End Sub

    <Fact>
    Public Sub ReleaseNotesMostraVersaoDataEItens()
        Dim notas As New Entity.ReleaseNotesEntry With {.Versao = "2.0.0", .Data = "2026-03-05", .Itens = New List(Of String) From {"Novo painel", "Correções"}}
        Using form = Mostrar(New ReleaseNotesForm(notas))
            ' Labels are filtered by prefix. The version is shown with a "v" prefix and the ISO
            ' date is shown as a Portuguese long date.
            Assert.Equal({"v2.0.0", "Painel Zentevo Data 2.0.0", "5 de março de 2026", "Novo painel", "Correções"}, Textos(form).Where(Function(t) {"v2", "Painel Z", "5 de", "Novo", "Corr"}.Any(Function(p) t.StartsWith(p))))
            Clicar(form, "Fechar")
            Assert.False(form.Visible)
        End Using
        ' An entry without Itens shows a placeholder text, and a Data value that cannot be parsed
        ' is shown as given.
        Using form = Mostrar(New ReleaseNotesForm(New Entity.ReleaseNotesEntry With {.Versao = "2.0.1", .Titulo = "Correções", .Data = "em breve"}))
            Assert.Contains("(Sem detalhes disponíveis.)", Textos(form))
            Assert.Contains("em breve", Textos(form))
        End Using
    End Sub

    <Fact>
    Public Sub AvisoDeNovaVersaoIniciaOUpdaterOuDizQueFalta()
        ' The Updater folder is removed first so the first click hits the missing-updater path.
        Dim updater = Path.Combine(Application.StartupPath, "Updater", "Updater.exe")
        If Directory.Exists(Path.GetDirectoryName(updater)) Then Directory.Delete(Path.GetDirectoryName(updater), True)
        Using form = Mostrar(New AtualizacaoPainelXtraForm(New Entity.Versao With {.Versao = "2.1.0", .Detalhes = "Melhorias"}, "1.0.3")), caixas As New Modais("OK")
            Assert.Contains("2.1.0", Textos(form))
            Assert.Contains("1.0.3", Textos(form))
            Assert.Contains("Melhorias", Textos(form))

            Clicar(form, "Atualizar agora")
            ' The message names the missing path on a new line, and the form stays open.
            Assert.Equal({$"Updater não encontrado:{Environment.NewLine}{updater}"}, caixas.Mensagens)
            Assert.True(form.Visible)

            CopiarExecutavel(updater)
            Clicar(form, "Atualizar agora")
            ' The copied executable writes execucoes.txt when it runs. Waiting for that file
            ' proves the updater was launched, and the form then hides.
            Esperar(Function() File.Exists(Path.Combine(Path.GetDirectoryName(updater), "execucoes.txt")))
            Assert.False(form.Visible)
        End Using
        Directory.Delete(Path.GetDirectoryName(updater), True)
    End Sub

    <Fact>
    Public Sub AtualizacaoObrigatoriaNaoFechaEAtualizarAgoraChamaOAtualizador()
        Dim atualizador = Path.Combine(Application.StartupPath, "Atualizacao", "atualizador.exe")
        Dim registro = Path.Combine(Path.GetDirectoryName(atualizador), "execucoes.txt")
        CopiarExecutavel(atualizador)
        If File.Exists(registro) Then File.Delete(registro)
        Dim dados As New RespostaVersaoAPI With {.TipoAtualizacao = "OBRIGATORIA", .VersaoDisponivel = "2.1.0", .EstimativaMinutos = 1,
                                                 .UrlPacote = "http://localhost:3001/downloads/PainelBririLix.zip", .Uuid = "u-1"}
        Using form = Mostrar(New AtualizacaoDisponivelForm(dados))
            Assert.Contains("ATUALIZAÇÃO OBRIGATÓRIA", Textos(form))
            Assert.Contains("Tempo estimado: 1 minuto", Textos(form))
            ' A mandatory update offers no Adiar control, and Close leaves the form visible.
            Assert.DoesNotContain("Adiar", Controles(form).Select(Function(c) c.Text))
            form.Close()
            Assert.True(form.Visible)

            ' Um atualizador que não inicia é avisado, e a tela obrigatória continua sem fechar.
            File.WriteAllText(atualizador, "sem permissão de execução")
            Using caixas As New Modais("OK")
                Clicar(form, "Atualizar agora")
                ' A file with text content cannot start as a process. The form reports this once
                ' and stays open.
                Assert.StartsWith("Não foi possível iniciar o atualizador", caixas.Mensagens.Single())
            End Using
            form.Close()
            Assert.True(form.Visible)
            CopiarExecutavel(atualizador)

            Clicar(form, "Atualizar agora")
            ' The test waits for the config_agente line because the log is complete only after it,
            ' and only then reads the arguments.
            Esperar(Function() File.Exists(registro) AndAlso File.ReadAllText(registro).Contains("config_agente="))
            ' The arguments come from the RespostaVersaoAPI fields, in this order: --versao,
            ' --url, --tipo, --uuid.
            Assert.Contains("argumentos=--versao 2.1.0 --url http://localhost:3001/downloads/PainelBririLix.zip --tipo OBRIGATORIA --uuid u-1", File.ReadAllText(registro))
            Assert.False(form.Visible)
        End Using
        Directory.Delete(Path.GetDirectoryName(atualizador), True)

        ' A lowercase "opcional" is shown in capitals, and a zero EstimativaMinutos is shown as
        ' "—". Adiar closes the form.
        Using form = Mostrar(New AtualizacaoDisponivelForm(New RespostaVersaoAPI With {.TipoAtualizacao = "opcional"}))
            Assert.Contains("ATUALIZAÇÃO OPCIONAL", Textos(form))
            Assert.Contains("Tempo estimado: —", Textos(form))
            Clicar(form, "Adiar")
            Assert.False(form.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ConexoesListadasAlteradasERemovidas()
        Assert.True(New Validacao().ValidaUsuarioAPI(Email, Senha).Sucesso)
        ' Marks the Portal RH product as installed; the test then expects the Portal RH add button
        ' to be visible.
        GDContext.Instancia.Cliente.ProdutosContratados.First(Function(p) p.codigoProduto = "GD-PORTALRH").Instalado = 1
        Dim conexao As New Conexao()
        conexao.GravaConexao(NovaConexao("Matriz", "contabil"))
        conexao.GravaConexao(NovaConexao("Filial", "filial"))
        EscreverConfigPortalRH()

        ' Answers Sim to every confirmation. Two removals below produce the two messages counted
        ' at the end.
        Using form = Mostrar(New ConexaoDataBaseXtraForm()), caixas As New Modais("Sim")
            Dim grade = Controles(form).OfType(Of DataGridView)().Single()
            ' Rows are rendered as "descricao:bancoDados". The Portal-RH row takes its database
            ' from the ORIGEM line of the Formularios config.
            Dim linhas = Function() grade.Rows.Cast(Of DataGridViewRow)().Select(Function(r) $"{r.Cells("descricao").Value}:{r.Cells("bancoDados").Value}").ToList()
            Dim selecionar = Sub(descricao As String)
                                 grade.ClearSelection()
                                 ' Setting CurrentCell selects the row that the edit and remove
                                 ' buttons act on.
                                 grade.CurrentCell = grade.Rows.Cast(Of DataGridViewRow)().First(Function(r) r.Cells("descricao").Value.Equals(descricao)).Cells("descricao")
                             End Sub
            Assert.Equal({"Matriz:contabil", "Filial:filial", "Portal-RH:folha"}, linhas())
            Assert.Equal("*******", grade.Rows(0).Cells("senha").Value)
            Assert.True(Campo(Of SimpleButton)(form, "SimpleButtonAdicionaPortalRH").Visible)

            ' Atualizar: a linha escolhida abre o formulário de banco com os seus dados; o OK grava
            ' a conexão alterada no lugar da antiga.
            selecionar("Filial")
            ' Answers the edit form: it checks that the selected database is pre-filled, renames
            ' the connection, then confirms with OK.
            Using New Modais(Sub(f)
                                 Assert.Equal("filial", Campo(Of ComboBoxEdit)(f, "BancoDadosComboBoxEdit").Text)
                                 Preencher(f, "DescricaoTextEdit", "Filial Sul")
                                 Clicar(f, "okSimpleButton")
                             End Sub, GetType(AdicionaDataBaseXtraForm))
                Clicar(form, "SimpleButton1")
            End Using
            Assert.Equal({"Matriz:contabil", "Filial Sul:filial", "Portal-RH:folha"}, linhas())
            ' The renamed connection keeps its place in the stored order.
            Assert.Equal({"Matriz", "Filial Sul"}, New Conexao().BuscaConexao().Select(Function(c) c.descricao))

            selecionar("Matriz")
            Clicar(form, "RemoverSimpleButton")
            Assert.Equal({"Filial Sul:filial", "Portal-RH:folha"}, linhas())
            Assert.Equal({"Filial Sul"}, New Conexao().BuscaConexao().Select(Function(c) c.descricao))
            ' Removing a connection regenerates the BuddyWin config.txt with only the connections
            ' that remain.
            Assert.Equal({"|server=localhost|porta=5432|usuario=postgres|senha=segredo|bancodados=filial|driver=1|"}, File.ReadAllLines(Path.Combine(_buddyWin, "config.txt")))

            selecionar("Portal-RH")
            Clicar(form, "RemoverSimpleButton")
            Assert.Equal({"Filial Sul:filial"}, linhas())
            ' Removing the Portal-RH row deletes both Formularios config files.
            Assert.False(_formularios.Any(AddressOf File.Exists))
            Assert.Equal(2, caixas.Mensagens.Count)
            Assert.True(form.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub NovoBancoComCampoVazioNaoGrava()
        Using form = Mostrar(New AdicionaDataBaseXtraForm()), caixas As New Modais("OK")
            ' With every field empty, only the required-fields message appears and nothing is
            ' stored.
            Clicar(form, "okSimpleButton")
            Assert.Equal({"Por favor, preencha os campos obrigatórios."}, caixas.Mensagens)
            Assert.Empty(New Conexao().BuscaConexao())
        End Using
    End Sub

    <Theory>
    <InlineData(GetType(AdicionaDataBaseXtraForm))>
    <InlineData(GetType(AdicionaDataBaseForm))>
    Public Sub NovoBancoBuscaOsBancosDoServidorEGravaOTipoAccess(tipo As Type)
        Using form = Mostrar(CType(Activator.CreateInstance(tipo), Form))
            Preencher(form, "DescricaoTextEdit", "Escritório", "ServidorTextEdit", "localhost", "PortaTextEdit", "5432", "UsuarioTextEdit", "postgres", "SenhaTextEdit", "postgres")
            Clicar(form, "BuscarSimpleButton")
            Dim bancos = Campo(Of ComboBoxEdit)(form, "BancoDadosComboBoxEdit")
            Assert.True(bancos.Enabled)
            bancos.SelectedItem = "postgres"
            Campo(Of ComboBoxEdit)(form, "ComboBoxEditTipoConexao").SelectedIndex = 1
            Clicar(form, "okSimpleButton")

            Assert.Equal(DialogResult.OK, form.DialogResult)
            Dim gravada = New Conexao().BuscaConexao().Single()
            Assert.Equal({"Escritório", "localhost", "5432", "postgres", "postgres", "postgres"}, {gravada.descricao, gravada.servidor, gravada.porta, gravada.usuario, gravada.senha, gravada.bancoDados})
            Assert.Equal(2, gravada.tipoConexao)
            Assert.Equal({"|server=localhost|porta=5432|usuario=postgres|senha=postgres|bancodados=postgres|driver=1|"}, File.ReadAllLines(Path.Combine(_buddyWin, "config.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub PortalRHGravaOrigemEDestinoNosDoisConfigDosFormularios()
        EscreverConfigPortalRH()
        Using form = Mostrar(New AdicionaDataBasePortalRHXtraForm())
            ' The fields are pre-filled from the ORIGEM and DESTINO lines of the existing config.
            Assert.Equal({"srv1", "5433", "u1", "folha", "srv2", "portal"}, {"TextEditServidorOrigem", "TextEditPortaOrigem", "TextEditusuarioOrigem", "ComboBoxEditBancoOrigem", "TextEditServidorDestino", "ComboBoxEditBancoDestino"}.Select(Function(n) Campo(Of Control)(form, n).Text))
            Preencher(form, "TextEditServidorDestino", "srv3", "TextEditSenhaDestino", "s3")
            ' Index 0 is written as driver=0 on the DESTINO line; the ORIGEM line is rewritten
            ' without a driver field.
            Campo(Of ComboBoxEdit)(form, "ComboBoxEditTipoConexao").SelectedIndex = 0
            Clicar(form, "okSimpleButton")
            Assert.False(form.Visible)
        End Using
        For Each arquivo In _formularios
            Assert.Equal({"|conexao=ORIGEM|server=srv1|porta=5433|usuario=u1|senha=s1|bancodados=folha",
                          "|conexao=DESTINO|server=srv3|porta=5434|usuario=u2|senha=s3|bancodados=portal|driver=0"}, File.ReadAllLines(arquivo))
        Next
    End Sub

    <Fact>
    Public Sub AtualizarProdutosBaixaExtraiEChamaCadaProdutoEmSilencio()
        ' Installs a WinForms synchronization context, so continuations from the form's async work
        ' are posted back to this thread and run during Esperar's DoEvents.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Assert.True(New Validacao().ValidaUsuarioAPI(Email, Senha).Sucesso)
        Call New Conexao().GravaConexao(NovaConexao("Matriz", "contabil"))
        Dim produtos = GDContext.Instancia.Cliente.ProdutosContratados

        ' Answers the start confirmation with Sim and the completion notice with OK.
        Using form = Mostrar(New AtualizarProdutosXtraForm(produtos, "Escritório Exemplo")), caixas As New Modais("Sim", "OK")
            Dim iniciar = Controles(form).OfType(Of SimpleButton)().Single(Function(b) b.Text = "Iniciar Atualização")
            Dim etapas As New List(Of String), liberadoDuranteAExecucao = False
            ' Watches the labels tagged "Escrita Fiscal". Each text change records the step name
            ' before the colon and whether the start button was enabled at that moment.
            For Each rotulo In Controles(form).OfType(Of Label)().Where(Function(l) "Escrita Fiscal".Equals(l.Tag))
                AddHandler rotulo.TextChanged, Sub(s, e)
                                                   etapas.Add(rotulo.Text.Split(":"c)(0).Trim())
                                                   liberadoDuranteAExecucao = liberadoDuranteAExecucao OrElse iniciar.Enabled
                                               End Sub
            Next
            ' Checking products alone leaves the start button disabled; it is enabled only once a
            ' connection is chosen in the combo.
            produtos.ForEach(Sub(p) p.CheckBox.Checked = True)
            Assert.False(iniciar.Enabled)
            Controles(form).OfType(Of ComboBoxEdit)().Single().SelectedIndex = 0
            Assert.True(iniciar.Enabled)
            Assert.All({"VacumCheckEdit", "BackupCheckEdit"}, Sub(n) Assert.True(form.ClientRectangle.Contains(Campo(Of CheckEdit)(form, n).Bounds)))
            Campo(Of CheckEdit)(form, "VacumCheckEdit").Checked = True

            iniciar.PerformClick()
            ' Waits up to 120 seconds for both the confirmation and the completion message.
            Esperar(Function() caixas.Mensagens.Count = 2, 120)

            Assert.Equal({"Deseja continuar? Uma vez iniciado este procedimento, não será mais possível interrompê-lo.", "Atualização concluída!"}, caixas.Mensagens)
            ' Distinct is used because progress updates repeat the same step name.
            Assert.Equal({"Baixando", "Extraindo", "Atualizando estrutura...", "Atualização concluída!"}, etapas.Distinct())
            Assert.False(liberadoDuranteAExecucao)
            Assert.All(Controles(form).OfType(Of ProgressBarControl)(), Sub(barra) Assert.Equal(100, barra.EditValue))
            ' After completion, every product's checkbox is both unchecked and disabled.
            Assert.All(produtos, Sub(p) Assert.False(p.CheckBox.Checked OrElse p.CheckBox.Enabled))
        End Using
        For Each nome In {"EscritaFiscal", "PortalRH"}
            ' Each product's executable was run with the silent arguments and the chosen
            ' connection's config line. Its log ends with an empty line.
            Assert.Equal({$"executavel={nome}.exe", "argumentos=/silenciosa/acessopainel/novacuum",
                          "config_agente=|server=localhost|porta=5432|usuario=postgres|senha=segredo|bancodados=contabil|driver=1", ""},
                         File.ReadAllLines(Path.Combine(_buddyWin, nome, "execucoes.txt")))
            Directory.Delete(Path.Combine(_buddyWin, nome), True)
        Next
        ' The Vacum choice made on the form is saved as 1 in configuracao_painel.
        Assert.Equal(1, Ambiente.Consulta(Of Integer)("SELECT vacum FROM configuracao_painel"))
    End Sub
End Class
