' Checks the local machine for the panel's database file and maps menu item names to executable
' paths. VerificaSePossuiArquivoDB either records the database path in the shared GDContext or
' warns and ends the process. Names pass through RemoverAcentos before the Select Case, so the
' cases use accent-free, space-free spellings under the context's DiretorioBuddyWin or
' DiretorioBuddyWeb.
Imports System.IO
Imports System.Globalization
Imports System.Linq
Imports System.Text
Imports System.Windows.Forms
Imports PainelBririlix.Modelo


Public Class ValidacoesMaquinaLocal
    Private ReadOnly _appContext As GDContext
    Sub New(appContext As GDContext)
        If appContext Is Nothing Then
            Throw New ArgumentNullException(NameOf(appContext))
        End If
        Me._appContext = appContext
    End Sub
    Public Sub New()
        MyClass.New(GDContext.Instancia)
    End Sub
    ''' <summary>
    ''' When coff.dat is absent, the warning blocks and then Environment.Exit(0) terminates the
    ''' process, so the call does not return to the caller.
    ''' </summary>
    Public Function VerificaSePossuiArquivoDB() As Boolean
        Dim caminhoDb = _appContext.DiretorioPainel & "\coff.dat"
        If File.Exists(caminhoDb) Then
            _appContext.DiretorioDoBanco = caminhoDb
            Return True
        End If
        MessageBox.Show("Alguns arquivos importantes para instalação não foram encontrados. Por favor, reinstale o painel de acesso BririLix.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Environment.Exit(0)
        Return False
    End Function
    ''' <summary>
    ''' Trims the name and expects &lt;dir&gt;\&lt;name&gt;\&lt;name&gt;.exe; for example, " Escrita
    ''' " gives ...\Escrita\Escrita.exe. Inner spaces are kept, unlike in MapeaOCaminhoDoExecutavel.
    ''' </summary>
    Public Function VerificaProdutoInstaladoNoDiretorio(nomeProduto As String) As Boolean
        Dim produtoNome = nomeProduto.Trim
        Dim caminhoExecutavel = Path.Combine(_appContext.DiretorioBuddyWin, produtoNome, $"{produtoNome}.exe")
        Return File.Exists(caminhoExecutavel)
    End Function
    ''' <summary>
    ''' Because accents and all spaces are removed first, "Frente de Caixa" reaches the
    ''' "FrentedeCaixa" case and "Portal RH On-line" reaches the "PortalRHOn-line" case. Unmatched
    ''' names fall to Case Else as &lt;dir&gt;\&lt;name&gt;\&lt;name&gt;.exe. A Nothing name throws
    ''' at Trim.
    ''' </summary>
    Public Function MapeaOCaminhoDoExecutavel(nomeDoItemClicado As String) As String
        nomeDoItemClicado = RemoverAcentos(nomeDoItemClicado)
        Dim diretorioBuddyWin = _appContext.DiretorioBuddyWin
        Dim diretorioBuddyWeb = _appContext.DiretorioBuddyWeb
        Select Case nomeDoItemClicado.Trim
            Case "Folha"
                Return Path.Combine(diretorioBuddyWin, "FolhaPagamento", "FolhaPagamento.exe")
            Case "Formulario"
                Return Path.Combine(diretorioBuddyWin, "FolhaPagamento", "eSocial", "Formulario.exe")
            Case "Escrita"
                Return Path.Combine(diretorioBuddyWin, "EscritaFiscal", "EscritaFiscal.exe")
            Case "Cooperativa(RadioTaxi)"
                Return Path.Combine(diretorioBuddyWin, "Cooperativa", "Cooperativa.exe")
            Case "Clube Hípico", "ClubeHipico"
                Return Path.Combine(diretorioBuddyWin, "ClubeHipico", "ClubeHipico.exe")
            Case "Administrativo"
                Return Path.Combine(diretorioBuddyWeb, "Administrativo", "Administrativo.UI.Windows.exe")
            Case "FrentedeCaixa"
                Return Path.Combine(diretorioBuddyWeb, "FrenteCaixa", "FrenteCaixa.UI.Windows.exe")
            Case "BuddyWebClientNF-E"
                Return Path.Combine(diretorioBuddyWeb, "BuddyWebClientNF-E", "BuddywebClient.exe")
            Case "PortalRHOn-line"
                Return Path.Combine(diretorioBuddyWin, "Formularios", "Formularios.exe")
            Case Else
                Dim nomeProduto = nomeDoItemClicado.Trim.Replace(" ", "")
                Return Path.Combine(diretorioBuddyWin, nomeProduto, $"{nomeProduto}.exe")
        End Select
    End Function
    ''' <summary>
    ''' Removes every \p{M} mark after FormD decomposition. Unlike RemoverAcentos, it keeps spaces,
    ''' does not recompose the text and throws on Nothing.
    ''' </summary>
    Public Function RemoveAccents(input As String) As String
        Dim normalizedString = input.Normalize(NormalizationForm.FormD)
        Dim expressao = New System.Text.RegularExpressions.Regex("\p{M}", System.Text.RegularExpressions.RegexOptions.Compiled)
        Return expressao.Replace(normalizedString, String.Empty)
    End Function
    ''' <summary>
    ''' FormD splits "í" into "i" plus a combining acute, the NonSpacingMark characters are dropped,
    ''' FormC recomposes the rest, and spaces are removed last: "Clube Hípico" becomes
    ''' "ClubeHipico". Nothing or empty input is returned unchanged.
    ''' </summary>
    Public Function RemoverAcentos(texto As String) As String
        If String.IsNullOrEmpty(texto) Then Return texto
        Dim normalizedString = texto.Normalize(NormalizationForm.FormD)
        Dim construtor = New StringBuilder()

        For Each c As Char In normalizedString
            Dim categoria = CharUnicodeInfo.GetUnicodeCategory(c)
            If categoria <> UnicodeCategory.NonSpacingMark Then construtor.Append(c)
        Next

        Return construtor.ToString.Normalize(NormalizationForm.FormC).Replace(" ", "")
    End Function
End Class
