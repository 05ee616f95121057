' Keeps process-wide state in a module, so every member is shared by all callers without an
' instance and lasts for the whole run. Folder paths derive from the executable's startup folder,
' and data tables plus the current ClienteDto hold loaded data. The other properties track the
' product being installed and version values. Nothing enforces an order of calls, so readers see
' whatever was last assigned.
Imports System.Data
Imports System.Windows.Forms

Public Module ParametrosGlobais
    Public Property DiretorioDoBanco As String
    Public Property SerialInstalacao As String
    Public Property PastaDestino As String

    Public ReadOnly Property DiretorioPainel As String
        Get
            Return Application.StartupPath

        End Get
    End Property

    Public ReadOnly Property DiretorioBuddyWin As String
        Get
            ' Goes one level up from the startup folder and appends BuddyWin, giving a sibling
            ' folder, as BuddyWeb below does too; at a drive root GetParent returns Nothing and
            ' this throws.
            Return IO.Path.Combine(IO.Directory.GetParent(Application.StartupPath).FullName, "BuddyWin")
        End Get
    End Property

    Public ReadOnly Property DiretorioBuddyWeb As String
        Get
            Return IO.Path.Combine(IO.Directory.GetParent(Application.StartupPath).FullName, "BuddyWeb")
        End Get
    End Property

    Public Property StatusEmpresa As String
    Public Property Cliente As ClienteDto

    Public Property ClienteDados As DataTable
    Public Property ConfiguracaoDados As DataTable
    Public Property ProdutoDados As DataTable

    Public Property CodigoDoProdutoInstalando As String
    Public Property NomeDoProdutoInstalando As String
    Public Property CodDownloadProdutoInstalando As String
    Public Property MensagemErro As String
    Public Property AtualizacaoDeSistema As Boolean

    Public Property codigoProduto As String
    Public Property nomeProduto As String
    Public Property valorDoItem As String
    Public Property valorTag As String
    Public Property validaSerial As Boolean
    Public Property ResetarParaInstalacao As Boolean = False


    Public Property idVersao As Integer = 5
    Public Property VersaoPainel As String = "1.0.3"
    Public Property UUId As String = "bdd5c31c-f6b5-475d-a045-9170379cff00"
    Public Property VersaoAtualizada As Boolean

End Module
