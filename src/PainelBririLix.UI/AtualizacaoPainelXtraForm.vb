' Shows an update notice comparing a Versao entity with the installed version string, and slides
' it into the bottom-right corner of the primary screen's working area. Load builds the controls,
' then positions the form, then starts the slide timer. The order matters because the position
' uses the final height, which AplicarEstiloModerno enlarges by the header band. "Atualizar agora"
' starts Updater.exe from the Updater folder beside the executable, with no arguments, and exits
' only if the start succeeds. The other buttons just close the form.
Imports System.IO
Imports DevExpress.XtraEditors
Imports PainelBririlix.Modelo.Entity

Public Class AtualizacaoPainelXtraForm

    Private Const FORM_W As Integer = 480
    ''' <summary>
    ''' FORM_H is the length of the left accent strip; MARGEM is the gap kept from the working
    ''' area's right and bottom edges.
    ''' </summary>
    Private Const FORM_H As Integer = 200
    Private Const MARGEM As Integer = 16

    Private ReadOnly _versaoNova As Versao
    Private ReadOnly _versaoAtual As String

    ''' <summary>
    ''' Exists only while sliding; OnSlideUp disposes it and sets it to Nothing on arrival.
    ''' </summary>
    Private _timerSlide As Timer
    Private _alvoY As Integer

    Public Sub New(versaoNova As Versao, versaoAtual As String)
        _versaoNova = versaoNova
        _versaoAtual = versaoAtual
        InitializeComponent()
    End Sub

    Private Sub AtualizacaoPainelXtraForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        BuildUI()
        PosicionarCantoInferiorDireito()
        AnimarEntrada()
    End Sub

    Private Sub PosicionarCantoInferiorDireito()
        ' The working area excludes the taskbar, so the form sits just above it, always on the
        ' primary screen.
        Dim workArea As Rectangle = Screen.PrimaryScreen.WorkingArea
        Me.Location = New Point(
        workArea.Right - Me.Width - MARGEM,
        workArea.Bottom - Me.Height - MARGEM
    )
    End Sub

    Private Sub AnimarEntrada()
        ' Keeps the corner position as the target, then moves the form to working-area bottom + 4
        ' (top was bottom - height - 16, plus height + 20), fully below the visible area.
        _alvoY = Me.Top
        Me.Top = Me.Top + Me.Height + 20

        ' A Tick-based timer, so OnSlideUp runs on the UI thread every 8 ms.
        _timerSlide = New Timer() With {.Interval = 8}
        AddHandler _timerSlide.Tick, AddressOf OnSlideUp
        _timerSlide.Start()
    End Sub

    Private Sub OnSlideUp(sender As Object, e As EventArgs)
        If Me.Top > _alvoY Then
            ' Eases out: each tick covers 30% of the remaining distance, at least 4 pixels. For
            ' example, 300 left moves 90, then 210 moves 63, and 10 left moves 4 instead of 3. The
            ' outer Math.Max stops the last step from overshooting.
            Dim passo = Math.Max(CInt((Me.Top - _alvoY) * 0.3), 4)
            Me.Top = Math.Max(Me.Top - passo, _alvoY)
        Else
            ' Snaps exactly to the target and releases the timer so ticks end.
            Me.Top = _alvoY
            _timerSlide.Stop()
            _timerSlide.Dispose()
            _timerSlide = Nothing
        End If
    End Sub

    Private Sub BuildUI()
        ' The header title is whatever Me.Text holds at this point.
        EstiloFormulario.AplicarEstiloModerno(Me, comBotaoFechar:=True)
        Dim y0 As Integer = EstiloFormulario.HDR

        Dim corAcento As Color = Color.FromArgb(0, 129, 179)
        Dim corTexto As Color = Color.FromArgb(30, 42, 58)
        Dim corSub As Color = Color.FromArgb(100, 120, 140)

        ' A 5-pixel accent strip down the left edge, starting under the header.
        Dim pnlBorda As New Panel() With {
        .Location = New Point(0, y0),
        .Size = New Size(5, FORM_H),
        .BackColor = corAcento
    }
        Me.Controls.Add(pnlBorda)

        ' A 44-pixel icon square at x 18; the text column starts 12 pixels to its right at 74.
        Dim pnlIcone As New Panel() With {
        .Location = New Point(18, y0 + 14),
        .Size = New Size(44, 44),
        .BackColor = Color.FromArgb(225, 243, 251)
    }
        pnlIcone.Controls.Add(New Label() With {
        .Text = "↑",
        .Font = New Font("Segoe UI", 18.0F, FontStyle.Bold),
        .ForeColor = corAcento,
        .TextAlign = ContentAlignment.MiddleCenter,
        .Dock = DockStyle.Fill
    })
        Me.Controls.Add(pnlIcone)

        Me.Controls.Add(New Label() With {
        .Text = "Nova versão disponível!",
        .Font = New Font("Segoe UI", 12.0F, FontStyle.Bold),
        .ForeColor = corTexto,
        .AutoSize = True,
        .Location = New Point(74, y0 + 14)
    })

        Me.Controls.Add(New Label() With {
        .Text = "O Painel Zentevo Data recebeu uma atualização.",
        .Font = New Font("Segoe UI", 9.0F),
        .ForeColor = corSub,
        .AutoSize = True,
        .Location = New Point(74, y0 + 38)
    })

        ' Divider from 18 to 462, mirroring the left margin.
        Me.Controls.Add(New Panel() With {
        .Location = New Point(18, y0 + 74),
        .Size = New Size(444, 1),
        .BackColor = Color.FromArgb(220, 226, 234)
    })

        ' Two columns: captions at 18, values at 160.
        Me.Controls.Add(New Label() With {
        .Text = "Versão disponível:",
        .Font = New Font("Segoe UI", 9.0F),
        .ForeColor = corSub,
        .AutoSize = True,
        .Location = New Point(18, y0 + 84)
    })
        Me.Controls.Add(New Label() With {
        .Text = _versaoNova.Versao,
        .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold),
        .ForeColor = corAcento,
        .AutoSize = True,
        .Location = New Point(160, y0 + 84)
    })

        Me.Controls.Add(New Label() With {
        .Text = "Versão instalada:",
        .Font = New Font("Segoe UI", 9.0F),
        .ForeColor = corSub,
        .AutoSize = True,
        .Location = New Point(18, y0 + 108)
    })
        Me.Controls.Add(New Label() With {
        .Text = _versaoAtual,
        .Font = New Font("Segoe UI", 9.0F),
        .ForeColor = corTexto,
        .AutoSize = True,
        .Location = New Point(160, y0 + 108)
    })

        ' Shown only when not blank, as a fixed 18-pixel line, so long details are cut instead of
        ' pushing the buttons down.
        If Not String.IsNullOrWhiteSpace(_versaoNova.Detalhes) Then
            Me.Controls.Add(New Label() With {
            .Text = _versaoNova.Detalhes,
            .Font = New Font("Segoe UI", 8.5F, FontStyle.Italic),
            .ForeColor = corSub,
            .AutoSize = False,
            .Size = New Size(444, 18),
            .Location = New Point(18, y0 + 130)
        })
        End If

        ' Below the details line, which ends at y0 + 148.
        Dim yBtn As Integer = y0 + 152

        Dim btnAgoraNao As New SimpleButton() With {
        .Text = "Agora não",
        .Size = New Size(100, 32),
        .Location = New Point(250, yBtn)
    }
        EstiloFormulario.EstiloSecundario(btnAgoraNao)
        AddHandler btnAgoraNao.Click, Sub(s, ev) Me.Close()
        Me.Controls.Add(btnAgoraNao)

        Dim btnAtualizar As New SimpleButton() With {
        .Text = "Atualizar agora",
        .Size = New Size(118, 32),
        .Location = New Point(360, yBtn)
    }
        EstiloFormulario.EstiloAcento(btnAtualizar)
        AddHandler btnAtualizar.Click, AddressOf IniciarAtualizacao
        Me.Controls.Add(btnAtualizar)
    End Sub

    Private Sub IniciarAtualizacao(sender As Object, e As EventArgs)
        ' Resolved from the executable's folder; nothing about _versaoNova is passed to it.
        Dim updaterPath = Path.Combine(Application.StartupPath, "Updater", "Updater.exe")

        ' On a missing updater the form stays open and the application keeps running.
        If Not File.Exists(updaterPath) Then
            GDMessageBox.Show($"Updater não encontrado:{Environment.NewLine}{updaterPath}",
                        "Painel Zentevo Data",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Warning)
            Return
        End If

        Try
            Process.Start(New ProcessStartInfo() With {
            .FileName = updaterPath,
            .UseShellExecute = True
        })
            ' Inside the Try so the application exits only after a successful start.
            Application.Exit()
        Catch ex As Exception
            GDMessageBox.Show($"Não foi possível iniciar o Updater:{Environment.NewLine}{ex.Message}",
                        "Painel Zentevo Data", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
