Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.DXErrorProvider
Imports PainelBririlix.BLL
Imports PainelBririlix.Modelo

''' <summary>
''' Dialog that adds a connection, or edits the one passed in NovaConexao, then saves it and updates
''' the config file.
''' </summary>
Public Class AdicionaDataBaseXtraForm
    Public Sub New()
        InitializeComponent()
        ' Rules are bound here because the editors must already exist and the OK handler relies on
        ' validationProvider.
        ValidaCampos()
    End Sub
    ''' <summary>
    ''' Nothing means a new connection. After OK it holds the model that was saved.
    ''' </summary>
    Public Property NovaConexao As ModeloConexao
    Dim validationProvider As DXValidationProvider
    Dim testeDataBase As New TesteBancoDados
    Dim conexao As New Conexao
    Dim GeraConfg As New GeraConfg
    Dim TesteANSI As New TestarDriverANSI

    Private Sub AdicionaDataBaseXtraForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Aplicar o estilo do formulário e dos botões
        EstiloFormulario.AplicarEstiloModerno(Me, False)
        EstiloFormulario.EstiloAcento(okSimpleButton)
        EstiloFormulario.EstiloSecundario(cancelarSimpleButton)

        'Adicionar o Tipo da Conexao 
        ComboBoxEditTipoConexao.Properties.Items.Add(New ComboBoxItem("PostgreSQL", 0))
        ComboBoxEditTipoConexao.Properties.Items.Add(New ComboBoxItem("Microsoft Access", 2))
        ComboBoxEditTipoConexao.Properties.Items.Add(New ComboBoxItem(TestarDriverANSI.RetornaDriverPostgreSQL16(), 1))

        'Definir o Padrao do Tipo de Conexao
        ComboBoxEditTipoConexao.SelectedIndex = 2

        If IsNothing(NovaConexao) Then
            NovaConexao = New ModeloConexao
        Else
            For Each Item As ComboBoxItem In ComboBoxEditTipoConexao.Properties.Items
                ' Object.Equals needs the same boxed type and value. If nothing matches, the
                ' default third item stays selected.
                If Object.Equals(Item.Value, NovaConexao.tipoConexao) Then
                    ComboBoxEditTipoConexao.SelectedItem = Item
                    Exit For
                End If
            Next

            DescricaoTextEdit.Text = NovaConexao.descricao
            ServidorTextEdit.Text = NovaConexao.servidor
            ' An existing connection must have at least one dadosConexao entry.
            PortaTextEdit.Text = NovaConexao.dadosConexao(0).porta
            UsuarioTextEdit.Text = NovaConexao.dadosConexao(0).usuario
            SenhaTextEdit.Text = NovaConexao.dadosConexao(0).senha
            BancoDadosComboBoxEdit.Text = NovaConexao.dadosConexao(0).bancoDados
        End If
    End Sub

    Private Sub BancoDadosComboBoxEdit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles BancoDadosComboBoxEdit.SelectedIndexChanged

        'Se um banco de dados foi selecionado em BancoDadosComboBoxEdit, habilitando o okSimpleButton, caso contrário, desabilite-o.
        okSimpleButton.Enabled = BancoDadosComboBoxEdit.Text.Length > 0

    End Sub

    Private Sub BuscarSimpleButton_Click(sender As Object, e As EventArgs) Handles BuscarSimpleButton.Click

        'Adiciona os bancos de dados no ComboBoxEdit
        testeDataBase.TesteBanco(BancoDadosComboBoxEdit, ServidorTextEdit.Text, UsuarioTextEdit.Text, SenhaTextEdit.Text, PortaTextEdit.Text)

    End Sub

    Private Sub okSimpleButton_Click(sender As Object, e As EventArgs) Handles okSimpleButton.Click

        'Realiza a validação dos campos do formulário usando validationProvider.
        Dim descricaoValida As Boolean = validationProvider.Validate(DescricaoTextEdit)
        Dim servidorValido As Boolean = validationProvider.Validate(ServidorTextEdit)
        Dim portaValida As Boolean = validationProvider.Validate(PortaTextEdit)
        Dim bancoDadosValido As Boolean = validationProvider.Validate(BancoDadosComboBoxEdit)

        ' All four Validate calls run first, so every blank field is marked, not just the first
        ' one.
        If descricaoValida AndAlso servidorValido AndAlso portaValida AndAlso bancoDadosValido Then

            'Verifica se existe um NovaConexao que já foi gravado no banco
            If NovaConexao.Id > 0 Then
                'Caso tenha apaga em cascata todas as suas dependencias
                Me.conexao.ExcluiConexao(Convert.ToInt16(NovaConexao.Id))
            End If

            ' The rebuilt model does not set Id, so the saved record replaces the one deleted
            ' above.
            Dim item As ComboBoxItem = TryCast(ComboBoxEditTipoConexao.SelectedItem, ComboBoxItem)
            'Caso os dados estejam validados , preenche novamente o NovaConexao 
            NovaConexao = New ModeloConexao With {
                .tipoConexao = CInt(item.Value),
                .descricao = DescricaoTextEdit.Text,
                .servidor = ServidorTextEdit.Text,
                .dadosConexao = New List(Of DadosConexao) From {
                    New DadosConexao With {
                        .porta = PortaTextEdit.Text,
                        .usuario = UsuarioTextEdit.Text,
                        .senha = SenhaTextEdit.Text,
                        .bancoDados = BancoDadosComboBoxEdit.Text
                    }
                }
            }

            ' This local instance hides the class field of the same name.
            Dim conexao As New Conexao
            'Grava os dados do modeloConexao
            conexao.GravaConexao(NovaConexao)

            'Adicioando o banco ao arquivo de config
            GeraConfg.CriarOuAdicionarConfig()

            'Se tudo esta ok 
            DialogResult = Windows.Forms.DialogResult.OK
            ' DialogResult is set before closing so the caller of ShowDialog sees OK.
            Close()
        Else
            GDMessageBox.Show("Por favor, preencha os campos obrigatórios.",
                                  "Painel BririLix",
                                  MessageBoxButtons.OK,
                                  MessageBoxIcon.Exclamation)
        End If

    End Sub

    ''' <summary>
    ''' The designer gives this button DialogResult Cancel, so the caller sees Cancel.
    ''' </summary>
    Private Sub cancelarSimpleButton_Click(sender As Object, e As EventArgs) Handles cancelarSimpleButton.Click
        Close()
    End Sub

    Private Sub ValidaCampos()

        'Inicializar o DXValidationProvider
        validationProvider = New DXValidationProvider()
        ' Auto mode also checks each editor as it loses focus, not only when OK calls Validate.
        validationProvider.ValidationMode = ValidationMode.Auto

        'Adiciona a Regra de validação Para os Campos Obrigatorios
        Dim requiredFieldRule = New ConditionValidationRule() With {
           .ConditionOperator = ConditionOperator.IsNotBlank,
           .ErrorText = "Este campo é obrigatório."
        }

        'Validação para campos obrigatórios no formulário
        'As condições para a validação são definidas em requiredFieldRule.
        validationProvider.SetValidationRule(DescricaoTextEdit, requiredFieldRule)
        validationProvider.SetValidationRule(ServidorTextEdit, requiredFieldRule)
        validationProvider.SetValidationRule(PortaTextEdit, requiredFieldRule)

        'Valida se foi selecionado o Banco de Dados 
        Dim opcaoRule = New ConditionValidationRule() With {
           .ConditionOperator = ConditionOperator.IsNotBlank,
           .ErrorText = "Por favor, selecione uma opção."
        }

        ' A separate rule lets the database box show its own error text.
        validationProvider.SetValidationRule(BancoDadosComboBoxEdit, opcaoRule)

    End Sub

End Class
