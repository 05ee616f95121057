' A dialog that collects connection settings, validates the required ones and saves them as a
' ModeloConexao. On load it fills the connection-type combo and, if the caller set NovaConexao
' beforehand, copies that connection into the editors. The search button asks TesteBancoDados to
' fill the database combo, and choosing a database enables OK. OK validates four editors, calls
' ExcluiConexao for a connection with a positive Id, writes a new one through Conexao, runs
' GeraConfg and closes with DialogResult.OK.
Imports DevExpress.XtraEditors.DXErrorProvider
Imports PainelBririlix.BLL
Imports PainelBririlix.Modelo

Public Class AdicionaDataBaseForm

    ''' <summary>
    ''' The caller may set this before showing the form to edit an existing connection; after OK it
    ''' holds the newly built object.
    ''' </summary>
    Public Property NovaConexao As ModeloConexao

    Private validationProvider As DXValidationProvider
    Private testeDataBase As New TesteBancoDados
    Private conexao As New Conexao

    Private GeraConfg As New GeraConfg
    Private TesteANSI As New TestarDriverANSI
    ''' <summary>
    ''' InitializeComponent must run first, because ValidaCampos attaches rules to editors it
    ''' creates.
    ''' </summary>
    Public Sub New()

        ' Inicializar componentes
        InitializeComponent()

        ' Chamar o método para adicionar a validação
        ValidaCampos()

    End Sub
    Private Sub AdicionaDataBaseForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        ' Stored values are 0, 2, 1 and do not follow list order, so a saved tipoConexao is
        ' matched by Value, not by index; SelectedIndex 2 picks the driver-name entry by default.
        ComboBoxEditTipoConexao.Properties.Items.Add(New ComboBoxItem("PostgreSQL", 0))
        ComboBoxEditTipoConexao.Properties.Items.Add(New ComboBoxItem("Microsoft Access", 2))
        ComboBoxEditTipoConexao.Properties.Items.Add(New ComboBoxItem(TestarDriverANSI.RetornaDriverPostgreSQL16, 1))

        ComboBoxEditTipoConexao.SelectedIndex = 2

        If NovaConexao Is Nothing Then
            NovaConexao = New ModeloConexao
        Else
            For Each item As ComboBoxItem In ComboBoxEditTipoConexao.Properties.Items
                ' Object.Equals also compares runtime types, so a stored tipoConexao matches only
                ' the same Integer value. If nothing matches, the third item stays selected.
                If Object.Equals(item.Value, NovaConexao.tipoConexao) Then
                    ComboBoxEditTipoConexao.SelectedItem = item
                    Exit For
                End If
            Next
            DescricaoTextEdit.Text = NovaConexao.descricao
            ServidorTextEdit.Text = NovaConexao.servidor
            ' Reads only the first dadosConexao entry, so an existing connection needs at least
            ' one.
            PortaTextEdit.Text = NovaConexao.dadosConexao(0).porta
            UsuarioTextEdit.Text = NovaConexao.dadosConexao(0).usuario
            SenhaTextEdit.Text = NovaConexao.dadosConexao(0).senha
            BancoDadosComboBoxEdit.Text = NovaConexao.dadosConexao(0).bancoDados
        End If


    End Sub

    Private Sub BancoDadosComboBoxEdit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles BancoDadosComboBoxEdit.SelectedIndexChanged
        ' OK is enabled only once a database name is present.
        If BancoDadosComboBoxEdit.Text.Length > 0 Then
            okSimpleButton.Enabled = True
        Else
            okSimpleButton.Enabled = False
        End If


    End Sub
    Private Sub BuscarSimpleButton_Click(sender As Object, e As EventArgs) Handles BuscarSimpleButton.Click
        ' The combo itself is passed so the test can fill it with databases; the port goes as
        ' text.
        testeDataBase.TesteBanco(BancoDadosComboBoxEdit, ServidorTextEdit.Text, UsuarioTextEdit.Text, SenhaTextEdit.Text, PortaTextEdit.Text)
    End Sub

    Private Sub okSimpleButton_Click(sender As Object, e As EventArgs) Handles okSimpleButton.Click

        Dim descricaoValido As Boolean = validationProvider.Validate(DescricaoTextEdit)
        Dim servidorValido As Boolean = validationProvider.Validate(ServidorTextEdit)
        Dim PortaValida As Boolean = validationProvider.Validate(PortaTextEdit)
        Dim BancoDadosValido As Boolean = validationProvider.Validate(BancoDadosComboBoxEdit)


        Dim selectItem As ComboBoxItem = TryCast(ComboBoxEditTipoConexao.SelectedItem, ComboBoxItem)

        ' Comparing a Boolean with Nothing compares it with False, so the whole condition holds
        ' only when all four validations pass.
        If descricaoValido AndAlso servidorValido <> Nothing AndAlso PortaValida <> Nothing AndAlso BancoDadosValido Then
            ' A positive Id marks a stored connection; it is passed to ExcluiConexao as Int16 and
            ' then written again as a new object.
            If NovaConexao.Id > 0 Then
                Me.conexao.ExcluiConexao(Convert.ToInt16(NovaConexao.Id))
            End If

            NovaConexao = New ModeloConexao With {
                .tipoConexao = selectItem.Value,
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
            ' This local instance shadows the conexao field.
            Dim conexao As New Conexao
            conexao.GravaConexao(NovaConexao)

            GeraConfg.CriarOuAdicionarConfig()

            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("Por favor, preencha os campos obrigatórios.")
        End If
    End Sub

#Region "Valida Campos"

    ''' <summary>
    ''' Manual mode means the rules run only through the explicit Validate calls in
    ''' okSimpleButton_Click. One rule instance serves three editors; user and password have no rule
    ''' and may be blank.
    ''' </summary>
    Private Sub ValidaCampos()
        ' Inicialização do provider de validação
        validationProvider = New DXValidationProvider With {
            .ValidationMode = ValidationMode.Manual
        }
        ' Regra de validação: ConditionOperator.IsNotBlank
        Dim notBlankRule As New ConditionValidationRule With {
            .ConditionOperator = ConditionOperator.IsNotBlank,
            .ErrorText = "Este campo é obrigatório."
        }
        ' Associando uma regra de validação a cada um dos TextEdits.
        validationProvider.SetValidationRule(DescricaoTextEdit, notBlankRule)
        validationProvider.SetValidationRule(ServidorTextEdit, notBlankRule)
        validationProvider.SetValidationRule(PortaTextEdit, notBlankRule)

        Dim comboboxnotBlankRule As New ConditionValidationRule With {
            .ConditionOperator = ConditionOperator.IsNotBlank,
            .ErrorText = "Por favor, selecione uma opção."
        }

        validationProvider.SetValidationRule(BancoDadosComboBoxEdit, comboboxnotBlankRule)

    End Sub
#End Region
#Region "Cancelar"
    ''' <summary>
    ''' Closes without saving anything.
    ''' </summary>
    Private Sub cancelarSimpleButton_Click(sender As Object, e As EventArgs) Handles cancelarSimpleButton.Click
        Me.Close()
    End Sub
    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs)

    End Sub


#End Region

#Region "Class ComboBoxItem: Combo Tipo de Conexão"
    ' Classe para armazenar os itens do ComboBox
    Public Class ComboBoxItem
        Public Property DisplayText As String
        Public Property Value As Object

        Public Sub New(text As String, value As Object)
            Me.DisplayText = text
            Me.Value = value
        End Sub

        ''' <summary>
        ''' The combo shows this text, so the label appears instead of the type name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.DisplayText
        End Function
    End Class
#End Region
End Class
