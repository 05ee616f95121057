Imports PainelBririlix.BLL
Imports DevExpress.XtraEditors
Imports PainelBririlix.Modelo
Imports PainelBririLix.DAL

Public Class AdicionaDataBasePortalRHXtraForm

    ' GDContext (padrão do projeto)
    Private ReadOnly _appContext As GDContext

    ' Propriedades
    Public Property NovaConexao As ModeloConexao

    Property Conexao As Conexao

    Property TesteDataBase As TesteBancoDados

    Property TesteANSI As TestarDriverANSI

    ''' <summary>
    ''' Conexao, TesteDataBase and TesteANSI are created here, before Load runs, because CarregaTela
    ''' and the test buttons use them.
    ''' </summary>
    Public Sub New()
        _appContext = GDContext.Instancia

        Conexao = New Conexao

        TesteDataBase = New TesteBancoDados

        TesteANSI = New TestarDriverANSI
        InitializeComponent()


    End Sub

    Private Sub AdicionaDataBasePortalRHXtraForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        EstiloFormulario.AplicarEstiloModerno(Me, False)
        EstiloFormulario.EstiloAcento(okSimpleButton)
        EstiloFormulario.EstiloSecundario(cancelarSimpleButton)
        CarregaTela()
    End Sub

    ''' <summary>
    ''' Fills the connection-type list, then copies the saved Portal RH connection into the origin
    ''' and destination fields. If no connection is saved, the fields stay empty and NovaConexao
    ''' gets a new ModeloConexao.
    ''' </summary>
    Private Sub CarregaTela()
        ' Item values are the numeric type codes later matched against tipoConexaoOrigem and
        ' saved. PostgreSQL is 0, the driver name from TestarDriverANSI is 1, and Microsoft Access
        ' is 2.
        ComboBoxEditTipoConexao.Properties.Items.Add(New ComboBoxItem("PostgreSQL", 0))
        ComboBoxEditTipoConexao.Properties.Items.Add(New ComboBoxItem("Microsoft Access", 2))
        ComboBoxEditTipoConexao.Properties.Items.Add(New ComboBoxItem(TestarDriverANSI.RetornaDriverPostgreSQL16, 1))
        ' Index 2 is the third item added, the driver entry with value 1. It stays selected when
        ' nothing is saved or no code matches.
        ComboBoxEditTipoConexao.SelectedIndex = 2
        Dim conexaoPortalRH = Conexao.BuscaConexaoPortalRH()
        If conexaoPortalRH Is Nothing Then
            NovaConexao = New ModeloConexao
            Return
        End If
        For Each item As ComboBoxItem In ComboBoxEditTipoConexao.Properties.Items
            ' Object.Equals compares the boxed values. For example, a saved tipoConexaoOrigem of 2
            ' selects "Microsoft Access".
            If Object.Equals(item.Value, conexaoPortalRH.tipoConexaoOrigem) Then
                ComboBoxEditTipoConexao.SelectedItem = item
                Exit For
            End If
        Next
        ComboBoxEditBancoOrigem.Text = conexaoPortalRH.bancoDadosOrigem
        TextEditServidorOrigem.Text = conexaoPortalRH.servidorOrigem
        TextEditusuarioOrigem.Text = conexaoPortalRH.usuarioOrigem
        TextEditSenhaOrigem.Text = conexaoPortalRH.senhaOrigem
        TextEditPortaOrigem.Text = conexaoPortalRH.portaOrigem

        ComboBoxEditBancoDestino.Text = conexaoPortalRH.bancoDadosDestino
        TextEditServidorDestino.Text = conexaoPortalRH.servidorDestino
        TextEditUsuarioDestino.Text = conexaoPortalRH.usuarioDestino
        TextEditSenhaDestino.Text = conexaoPortalRH.senhaDestino
        TextEditPortaDestino.Text = conexaoPortalRH.portaDestino

    End Sub

    ''' <summary>
    ''' Tests the origin connection. The database combo box itself is passed, not only its text.
    ''' </summary>
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        TesteDataBase.TesteBanco(ComboBoxEditBancoOrigem, TextEditServidorOrigem.Text, TextEditusuarioOrigem.Text, TextEditSenhaOrigem.Text, TextEditPortaOrigem.Text)

    End Sub

    ''' <summary>
    ''' Same test as the origin button, using the destination fields.
    ''' </summary>
    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        TesteDataBase.TesteBanco(ComboBoxEditBancoDestino, TextEditServidorDestino.Text, TextEditUsuarioDestino.Text, TextEditSenhaDestino.Text, TextEditPortaDestino.Text)
    End Sub

    ''' <summary>
    ''' Builds the model from the current field text, writes both config files, reloads the form and
    ''' closes it. The connection type comes from the selected ComboBoxItem's Value converted with
    ''' CInt.
    ''' </summary>
    Private Sub okSimpleButton_Click(sender As Object, e As EventArgs) Handles okSimpleButton.Click
        Dim conexaoRH = New ModeloConexaoPortalRH With {
            .servidorOrigem = TextEditServidorOrigem.Text,
            .portaOrigem = TextEditPortaOrigem.Text,
            .usuarioOrigem = TextEditusuarioOrigem.Text,
            .senhaOrigem = TextEditSenhaOrigem.Text,
            .bancoDadosOrigem = ComboBoxEditBancoOrigem.Text,
            .tipoConexaoOrigem = CInt(CType(ComboBoxEditTipoConexao.SelectedItem, ComboBoxItem).Value),
            .servidorDestino = TextEditServidorDestino.Text,
            .portaDestino = TextEditPortaDestino.Text,
            .usuarioDestino = TextEditUsuarioDestino.Text,
            .senhaDestino = TextEditSenhaDestino.Text,
            .bancoDadosDestino = ComboBoxEditBancoDestino.Text
            }
        AtualizarArquivoConfig(conexaoRH)
        CarregaTela()
        Me.Close()

    End Sub

    ''' <summary>
    ''' Writes the same two lines, origin first and destination second, to Formularios\config.txt
    ''' and Formularios\FormulariosTray\config.txt. WriteAllLines throws if either folder does not
    ''' exist.
    ''' </summary>
    Private Sub AtualizarArquivoConfig(conexaoRH As ModeloConexaoPortalRH)
        Dim caminhoFormularios As String = System.IO.Path.Combine(_appContext.DiretorioBuddyWin, "Formularios", "config.txt")
        Dim caminhoFormulariosTray As String = System.IO.Path.Combine(_appContext.DiretorioBuddyWin, "Formularios", "FormulariosTray", "config.txt")
        Dim linhaOrigem = $"|conexao=ORIGEM|server={conexaoRH.servidorOrigem}|porta={conexaoRH.portaOrigem}|usuario={conexaoRH.usuarioOrigem}|senha={conexaoRH.senhaOrigem}|bancodados={conexaoRH.bancoDadosOrigem}"
        ' The driver field goes on the destination line but carries the origin connection type.
        ' With Microsoft Access selected, the line ends in "|driver=2".
        Dim linhaDestino = $"|conexao=DESTINO|server={conexaoRH.servidorDestino}|porta={conexaoRH.portaDestino}|usuario={conexaoRH.usuarioDestino}|senha={conexaoRH.senhaDestino}|bancodados={conexaoRH.bancoDadosDestino}|driver={conexaoRH.tipoConexaoOrigem}"
        ' Any existing file is removed before it is rewritten, so only the two new lines remain.
        If IO.File.Exists(caminhoFormularios) Then
            IO.File.Delete(caminhoFormularios)
        End If
        If IO.File.Exists(caminhoFormulariosTray) Then
            IO.File.Delete(caminhoFormulariosTray)
        End If
        IO.File.WriteAllLines(caminhoFormularios, New String() {linhaOrigem, linhaDestino})
        IO.File.WriteAllLines(caminhoFormulariosTray, New String() {linhaOrigem, linhaDestino})

    End Sub

    ''' <summary>
    ''' Pairs a display label with a type code. ToString returns Text, so the combo box shows the
    ''' label while Value holds the code.
    ''' </summary>
    Public Class ComboBoxItem
        Public Property Text As String
        Public Property Value As Object

        Public Sub New(text As String, value As Object)
            Me.Text = text
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

End Class
