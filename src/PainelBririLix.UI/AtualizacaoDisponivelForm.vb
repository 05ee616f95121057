Imports System.IO
Imports System.Text.RegularExpressions
Imports DevExpress.XtraEditors
Imports PainelBririlix.BLL.VerificacaoVersaoService

''' <summary>
''' Modal de atualização disponível via API. Sem slide, sem auto-close, sem controles de tempo.
''' </summary>
Public Class AtualizacaoDisponivelForm

#Region " Constantes "
    ''' <summary>
    ''' Pixel layout values: FORM_W sets the separator width and right-aligns the buttons, while
    ''' CONTENT_H and FOOTER_H place the footer below the header band.
    ''' </summary>
    Private Const FORM_W As Integer = 480
    Private Const CONTENT_H As Integer = 228
    Private Const PAD As Integer = 24
    Private Const BTN_W As Integer = 148
    Private Const BTN_H As Integer = 34
    Private Const FOOTER_H As Integer = 68
#End Region

#Region " Campos "
    Private ReadOnly _dados As RespostaVersaoAPI
    Private ReadOnly _ehObrigatoria As Boolean
    ''' <summary>
    ''' Stays False until an update launch is attempted; while False, a mandatory form cancels every
    ''' close request.
    ''' </summary>
    Private _lancandoAtualizador As Boolean = False
#End Region

#Region " Paleta "
    Private Shared ReadOnly CorFundo As Color = Color.FromArgb(245, 247, 250)
    Private Shared ReadOnly CorTexto As Color = Color.FromArgb(30, 42, 58)
    Private Shared ReadOnly CorSubtexto As Color = Color.FromArgb(100, 120, 140)
    Private Shared ReadOnly CorSeparador As Color = Color.FromArgb(215, 223, 233)
    Private Shared ReadOnly CorObrig As Color = Color.FromArgb(165, 45, 35)
    Private Shared ReadOnly CorOpcional As Color = Color.FromArgb(0, 129, 179)
#End Region

#Region " Construtor "
    Public Sub New(dados As RespostaVersaoAPI)
        If dados Is Nothing Then Throw New ArgumentNullException(NameOf(dados))
        _dados = dados
        ' Matches "obrigatoria" in any casing; a null or any other value counts as optional.
        _ehObrigatoria = String.Equals(dados.TipoAtualizacao, "obrigatoria", StringComparison.OrdinalIgnoreCase)
        InitializeComponent()
        ' Set before Load so AplicarEstiloModerno can show it in the header.
        Me.Text = "Atualização Disponível"
    End Sub
#End Region

#Region " Load "
    Private Sub AtualizacaoDisponivelForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Runs after InitializeComponent, so designer controls are pushed below the header, and
        ' controls added afterwards use y0 = HDR themselves. The close button is offered only for
        ' optional updates.
        EstiloFormulario.AplicarEstiloModerno(Me, Not _ehObrigatoria)
        Dim y0 As Integer = EstiloFormulario.HDR

        ' Badge
        Dim lblBadge As New Label() With {
            .Text = If(_ehObrigatoria, "ATUALIZAÇÃO OBRIGATÓRIA", "ATUALIZAÇÃO OPCIONAL"),
            .Font = New Font("Segoe UI", 7.5F, FontStyle.Bold),
            .ForeColor = Color.White,
            .BackColor = If(_ehObrigatoria, CorObrig, CorOpcional),
            .AutoSize = False,
            .Size = New Size(168, 20),
            .Location = New Point(PAD, y0 + 18),
            .TextAlign = ContentAlignment.MiddleCenter
        }
        Me.Controls.Add(lblBadge)

        ' Versão
        Dim lblVersao As New Label() With {
            .Text = If(String.IsNullOrEmpty(_dados.VersaoDisponivel), "—", _dados.VersaoDisponivel),
            .Font = New Font("Segoe UI", 26.0F, FontStyle.Bold),
            .ForeColor = CorTexto,
            .AutoSize = True,
            .Location = New Point(PAD, y0 + 44)
        }
        Me.Controls.Add(lblVersao)

        ' Tempo
        Dim minutos As Integer = _dados.EstimativaMinutos
        ' Example: 1 gives "1 minuto" and 5 gives "5 minutos"; zero or negative shows a dash.
        Dim textoMinutos As String = If(
            minutos > 0,
            $"Tempo estimado: {minutos} minuto{If(minutos = 1, "", "s")}",
            "Tempo estimado: —")
        Dim lblTempo As New Label() With {
            .Text = textoMinutos,
            .Font = New Font("Segoe UI", 9.5F, FontStyle.Regular),
            .ForeColor = CorSubtexto,
            .AutoSize = True,
            .Location = New Point(PAD, y0 + 110)
        }
        Me.Controls.Add(lblTempo)

        ' Rodapé
        Dim yRod As Integer = y0 + CONTENT_H - FOOTER_H
        ' Footer line at 52 + 228 - 68 = 212, across the full width.
        Me.Controls.Add(New Panel() With {
            .Location = New Point(0, yRod),
            .Size = New Size(FORM_W, 1),
            .BackColor = CorSeparador
        })

        ' Buttons at 229, so 17 + 34 + 17 fills the 68-pixel footer.
        Dim yBtn As Integer = yRod + 17

        ' Right-aligned: 480 - 148 - 24 = 308.
        Dim btnAtualizar As New SimpleButton() With {
            .Text = "Atualizar agora",
            .Size = New Size(BTN_W, BTN_H),
            .Location = New Point(FORM_W - BTN_W - PAD, yBtn),
            .Cursor = Cursors.Hand
        }
        EstiloFormulario.EstiloAcento(btnAtualizar)
        AddHandler btnAtualizar.Click, AddressOf BtnAtualizar_Click
        Me.Controls.Add(btnAtualizar)

        If Not _ehObrigatoria Then
            ' Left of the primary button with an 8-pixel gap: 480 - 296 - 24 - 8 = 152, ending at
            ' 300.
            Dim btnAdiar As New SimpleButton() With {
                .Text = "Adiar",
                .Size = New Size(BTN_W, BTN_H),
                .Location = New Point(FORM_W - (BTN_W * 2) - PAD - 8, yBtn),
                .Cursor = Cursors.Hand
            }
            EstiloFormulario.EstiloSecundario(btnAdiar)
            AddHandler btnAdiar.Click, Sub(s, ev) Me.Close()
            Me.Controls.Add(btnAdiar)
        End If
    End Sub
#End Region

#Region " Eventos "
    Private Sub BtnAtualizar_Click(sender As Object, e As EventArgs)
        ' Resolved from the executable's folder, not the working directory.
        Dim caminhoAtualizador As String = Path.Combine(Application.StartupPath, "Atualizacao", "atualizador.exe")

        ' On a missing updater the flag is untouched, so a mandatory form stays open.
        If Not File.Exists(caminhoAtualizador) Then
            GDMessageBox.Show(
                $"O atualizador não foi encontrado em:{Environment.NewLine}{caminhoAtualizador}",
                "Atualização",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
            Return
        End If

        ' Each value is escaped and wrapped in double quotes, so spaces or quotes stay inside one
        ' argument.
        Dim args As String =
            $"--versao ""{EscaparArg(_dados.VersaoDisponivel)}"" --url ""{EscaparArg(_dados.UrlPacote)}"" --tipo ""{EscaparArg(_dados.TipoAtualizacao)}"" --uuid ""{EscaparArg(_dados.Uuid)}"""

        ' Must be True before Application.Exit, which raises FormClosing here; a mandatory form
        ' would otherwise cancel it and abort the exit.
        _lancandoAtualizador = True

        Try
            Process.Start(New ProcessStartInfo(caminhoAtualizador, args) With {
                .UseShellExecute = True
            })
        Catch ex As Exception
            ' Not launched: a mandatory form must stay open again.
            _lancandoAtualizador = False
            GDMessageBox.Show($"Não foi possível iniciar o atualizador:{Environment.NewLine}{ex.Message}", "Atualização", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        ' Reached only when Process.Start did not throw.
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Escapes for Windows command-line parsing inside a quoted argument. Backslashes before a
    ''' quote are doubled and the quote gets its own backslash, so a"b becomes a\"b. Trailing
    ''' backslashes are doubled so they don't escape the closing quote, so C:\x\ becomes C:\x\\.
    ''' Null becomes an empty argument.
    ''' </summary>
    Private Shared Function EscaparArg(valor As String) As String
        If valor Is Nothing Then Return String.Empty
        Dim escapado As String = Regex.Replace(valor, "(\\*)""", "$1$1\""")
        Return Regex.Replace(escapado, "(\\+)$", "$1$1")
    End Function

    ''' <summary>
    ''' Cancels every close of a mandatory form, including Application.Exit, until the launch flag
    ''' is set.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If _ehObrigatoria AndAlso Not _lancandoAtualizador Then
            e.Cancel = True
            Return
        End If
        MyBase.OnFormClosing(e)
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' Escape is swallowed on a mandatory form and closes an optional one.
        If _ehObrigatoria AndAlso e.KeyCode = Keys.Escape Then
            e.Handled = True
            Return
        End If
        If e.KeyCode = Keys.Escape AndAlso Not _ehObrigatoria Then Me.Close()
        MyBase.OnKeyDown(e)
    End Sub
#End Region

End Class
