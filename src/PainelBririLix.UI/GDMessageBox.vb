' A borderless XtraForm used in place of the standard message box. It is shown modally and returns
' a DialogResult. Each public Show overload routes to Exibir, which creates the form, waits on
' ShowDialog and reads the result from the private field _resultado. When the form loads, OnLoad
' calls Construir, which measures the message text first and then sizes the form and places the
' header, text, separator and buttons. The result is set in one of two ways: a button's Click
' handler, or the Escape and Enter handling in OnKeyDown.
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

''' <summary>
''' Caixa de mensagem customizada — substitui System.Windows.Forms.MessageBox.
''' Uso:    GDMessageBox.Show(texto, titulo)
'''         GDMessageBox.Show(texto, titulo, MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
'''
''' Retorna System.Windows.Forms.DialogResult para compatibilidade total.
''' </summary>
Public Class GDMessageBox
    Inherits XtraForm

    ' ── Dimensões ───────────────────────────────────────────────────────────
    Private Const FORM_W    As Integer = 440
    ''' <summary>
    ''' Height of the coloured header panel. The body text starts 24 pixels below it, so these
    ''' values are repeated in the arithmetic in Construir.
    ''' </summary>
    Private Const HEADER_H  As Integer = 52
    Private Const PAD_H     As Integer = 24
    Private Const CONTENT_W As Integer = 392   ' FORM_W - 2*PAD_H
    Private Const BTN_W     As Integer = 106
    Private Const BTN_H     As Integer = 34
    Private Const FOOTER_H  As Integer = 60
    Private Const PAD_BODY  As Integer = 20

    ' ── Paleta ──────────────────────────────────────────────────────────────
    Private Shared ReadOnly CorHeaderPadrao  As Color = Color.FromArgb(30,  42,  58)
    ''' <summary>
    ''' The warning and error header colours are chosen by CorDoHeader. Every other icon value gets
    ''' CorHeaderPadrao.
    ''' </summary>
    Private Shared ReadOnly CorHeaderAviso   As Color = Color.FromArgb(175, 96,  26)
    Private Shared ReadOnly CorHeaderErro    As Color = Color.FromArgb(165, 45,  35)
    Private Shared ReadOnly CorFundo         As Color = Color.FromArgb(245, 247, 250)
    Private Shared ReadOnly CorAcento        As Color = Color.FromArgb(0,   129, 179)
    Private Shared ReadOnly CorTextoSecundario As Color = Color.FromArgb(100, 120, 140)
    Private Shared ReadOnly CorTextoPrincipal  As Color = Color.FromArgb(30,  42,  58)
    Private Shared ReadOnly CorSeparador     As Color = Color.FromArgb(215, 223, 233)
    Private Shared ReadOnly CorBotaoSecundario As Color = Color.FromArgb(220, 226, 234)

    ' ── Estado ──────────────────────────────────────────────────────────────
    Private _resultado As DialogResult = DialogResult.None
    ''' <summary>
    ''' These are fixed in the constructor, but they are only read when OnLoad runs Construir, so
    ''' the form is built lazily on first display.
    ''' </summary>
    Private ReadOnly _texto  As String
    Private ReadOnly _titulo As String
    Private ReadOnly _botoes As MessageBoxButtons
    Private ReadOnly _icone  As MessageBoxIcon

    ' ── Construtor ──────────────────────────────────────────────────────────
    Private Sub New(texto As String, titulo As String,
                    botoes As MessageBoxButtons, icone As MessageBoxIcon)
        _texto  = texto
        _titulo = titulo
        _botoes = botoes
        _icone  = icone

        ' With no border the window has no system title bar, so the coloured header panel serves
        ' as the visible title.
        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        StartPosition   = FormStartPosition.CenterParent
        BackColor       = CorFundo
        ShowInTaskbar   = False
        ' KeyPreview lets OnKeyDown see Escape and Enter before the buttons do, which is needed
        ' because no button can take focus by tab.
        KeyPreview      = True
    End Sub

    ' ── API pública ─────────────────────────────────────────────────────────
    Public Shared Function Show(texto As String,
                                titulo As String) As DialogResult
        ' Every overload fills in defaults and hands off to Exibir. A missing button set becomes
        ' OK, and a missing icon becomes None.
        Return Exibir(texto, titulo, MessageBoxButtons.OK, MessageBoxIcon.None)
    End Function

    Public Shared Function Show(texto   As String,
                                titulo  As String,
                                botoes  As MessageBoxButtons) As DialogResult
        Return Exibir(texto, titulo, botoes, MessageBoxIcon.None)
    End Function

    Public Shared Function Show(texto   As String,
                                titulo  As String,
                                botoes  As MessageBoxButtons,
                                icone   As MessageBoxIcon) As DialogResult
        Return Exibir(texto, titulo, botoes, icone)
    End Function

    Private Shared Function Exibir(texto   As String,
                                    titulo  As String,
                                    botoes  As MessageBoxButtons,
                                    icone   As MessageBoxIcon) As DialogResult
        ' Using disposes the form once ShowDialog returns. _resultado is read before disposal,
        ' inside the same block.
        Using dlg As New GDMessageBox(texto, titulo, botoes, icone)
            dlg.ShowDialog()
            ' The form's own DialogResult property is ignored. If the window closes in any way
            ' other than a button, Escape or Enter, the field is still None.
            Return dlg._resultado
        End Using
    End Function

    ' ── Layout ──────────────────────────────────────────────────────────────
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Construir()
    End Sub

    Private Sub Construir()
        ' The text height is measured up front so that the total height can be computed. For the
        ' minimum height of 40 this gives 52 + 24 + 40 + 20 + 60 = 196 client pixels.
        Dim textoH      = MedirAlturaTexto(_texto, CONTENT_W)
        Dim clientH     = HEADER_H + 24 + textoH + PAD_BODY + FOOTER_H

        ClientSize = New Size(FORM_W, clientH)

        ' ── Header ──────────────────────────────────────────────────────────
        Dim pnlHeader As New Panel With {
            .Location  = New Point(0, 0),
            .Size      = New Size(FORM_W, HEADER_H),
            .BackColor = CorDoHeader(_icone)
        }

        Dim glifoCode = GlifoDoIcone(_icone)
        Dim tituloX   = PAD_H

        ' A glyph of 0 means the icon has no symbol, and in that case the title starts at the left
        ' padding.
        If glifoCode <> 0 Then
            Dim lblIcone As New Label With {
                .Text      = ChrW(glifoCode),
                .Font      = New Font("Segoe MDL2 Assets", 20, FontStyle.Regular, GraphicsUnit.Pixel),
                .ForeColor = Color.White,
                .AutoSize  = False,
                .Size      = New Size(40, HEADER_H),
                .Location  = New Point(PAD_H, 0),
                .TextAlign = ContentAlignment.MiddleCenter
            }
            pnlHeader.Controls.Add(lblIcone)
            ' 68 is the left padding of 24, plus the icon label width of 40, plus a gap of 4. The
            ' title width then shrinks from 392 to 440 − 68 − 24 = 348.
            tituloX = 68
        End If

        Dim lblTitulo As New Label With {
            .Text      = _titulo,
            .ForeColor = Color.White,
            .Font      = New Font("Segoe UI", 10.5F, FontStyle.Regular),
            .AutoSize  = False,
            .Size      = New Size(FORM_W - tituloX - PAD_H, HEADER_H),
            .Location  = New Point(tituloX, 0),
            .TextAlign = ContentAlignment.MiddleLeft
        }
        pnlHeader.Controls.Add(lblTitulo)
        Controls.Add(pnlHeader)

        ' ── Texto ───────────────────────────────────────────────────────────
        Dim txtY As Integer = HEADER_H + 24

        ' The label is sized to exactly the measured height. It does not auto-size, so its font
        ' must match the font used in MedirAlturaTexto or text could be clipped.
        Dim lblTexto As New Label With {
            .Text      = _texto,
            .Font      = New Font("Segoe UI", 9.5F, FontStyle.Regular),
            .ForeColor = CorTextoPrincipal,
            .AutoSize  = False,
            .Size      = New Size(CONTENT_W, textoH),
            .Location  = New Point(PAD_H, txtY),
            .TextAlign = ContentAlignment.TopLeft
        }
        Controls.Add(lblTexto)

        ' ── Separador ───────────────────────────────────────────────────────
        Dim sepY As Integer = HEADER_H + 24 + textoH + PAD_BODY

        ' A separator 1 pixel high, positioned where the body ends. The 60-pixel footer lies below
        ' it.
        Dim sep As New Panel With {
            .Location  = New Point(0, sepY),
            .Size      = New Size(FORM_W, 1),
            .BackColor = CorSeparador
        }
        Controls.Add(sep)

        ' ── Botões ─────────────────────────────────────────────────────────
        Dim btnY  As Integer = sepY + 13   ' 13+34+13 = 60
        ' The first button goes against the right padding at x = 440 − 24 − 106 = 310. Each
        ' following button moves left by its width plus an 8-pixel gap, giving 196 and then 82.
        Dim btnX  As Integer = FORM_W - PAD_H - BTN_W

        ' Buttons are placed right to left in list order. The first entry in CriarBotoes therefore
        ' ends up rightmost, and the primary button sits furthest left.
        For Each btn In CriarBotoes()
            btn.Location = New Point(btnX, btnY)
            Controls.Add(btn)
            btnX -= BTN_W + 8
        Next

        ' This keeps the header on top of the z-order among the form's direct child controls.
        pnlHeader.BringToFront()
    End Sub

    Private Function CriarBotoes() As List(Of Button)
        Dim lista As New List(Of Button)
        ' Any button set not listed here, such as AbortRetryIgnore or RetryCancel, falls through
        ' to a single OK button.
        Select Case _botoes
            Case MessageBoxButtons.OK
                lista.Add(CriarBtn("OK",      DialogResult.OK,     True))
            Case MessageBoxButtons.OKCancel
                lista.Add(CriarBtn("Cancelar", DialogResult.Cancel, False))
                lista.Add(CriarBtn("OK",       DialogResult.OK,     True))
            Case MessageBoxButtons.YesNo
                lista.Add(CriarBtn("Não",   DialogResult.No,  False))
                lista.Add(CriarBtn("Sim",   DialogResult.Yes, True))
            Case MessageBoxButtons.YesNoCancel
                lista.Add(CriarBtn("Cancelar", DialogResult.Cancel, False))
                lista.Add(CriarBtn("Não",      DialogResult.No,     False))
                lista.Add(CriarBtn("Sim",      DialogResult.Yes,    True))
            Case Else
                lista.Add(CriarBtn("OK", DialogResult.OK, True))
        End Select
        Return lista
    End Function

    Private Function CriarBtn(texto As String, resultado As DialogResult, primario As Boolean) As Button
        Dim btn As New Button With {
            .Text      = texto,
            .Size      = New Size(BTN_W, BTN_H),
            .FlatStyle = Windows.Forms.FlatStyle.Flat,
            .Font      = New Font("Segoe UI", 9, FontStyle.Regular),
            .Cursor    = Cursors.Hand,
            .TabStop   = False
        }

        ' Primary and secondary buttons differ only in colours. Both have no border and use flat
        ' styling.
        If primario Then
            btn.BackColor                        = CorAcento
            btn.ForeColor                        = Color.White
            btn.FlatAppearance.BorderSize        = 0
            btn.FlatAppearance.MouseOverBackColor = Color.FromArgb(0, 110, 160)
        Else
            btn.BackColor                        = CorBotaoSecundario
            btn.ForeColor                        = CorTextoSecundario
            btn.FlatAppearance.BorderSize        = 0
            btn.FlatAppearance.MouseOverBackColor = Color.FromArgb(200, 210, 220)
        End If

        ' The closure captures the resultado value of this specific button. It stores that value
        ' in the field before closing, and Exibir returns it.
        AddHandler btn.Click, Sub(s, ev)
                                  _resultado = resultado
                                  Close()
                              End Sub
        Return btn
    End Function

    ' ── Teclado ─────────────────────────────────────────────────────────────
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' Escape always yields Cancel, whatever button set is shown.
        If e.KeyCode = Keys.Escape Then
            _resultado = DialogResult.Cancel
            Close()
        ElseIf e.KeyCode = Keys.Return Then
            ' Enter is decided from the button set alone: Yes for YesNo and YesNoCancel, OK for
            ' everything else, including OKCancel.
            _resultado = If(_botoes = MessageBoxButtons.YesNo OrElse
                            _botoes = MessageBoxButtons.YesNoCancel,
                            DialogResult.Yes, DialogResult.OK)
            Close()
        End If
        ' The base handler still runs after Close, so any KeyDown subscribers are notified as
        ' well.
        MyBase.OnKeyDown(e)
    End Sub

    ' ── Helpers estáticos ───────────────────────────────────────────────────
    Private Shared Function MedirAlturaTexto(texto As String, largura As Integer) As Integer
        ' A screen Graphics from a null window handle lets the text be measured before the form
        ' has a handle or any controls.
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            Using f As New Font("Segoe UI", 9.5F)
                Dim sz = g.MeasureString(texto, f, largura)
                ' MeasureString wraps the text at the given width. A height of 17.3 becomes 18,
                ' plus 8 padding makes 26, and the floor of 40 then lifts it to 40.
                Return Math.Max(CInt(Math.Ceiling(sz.Height)) + 8, 40)
            End Using
        End Using
    End Function

    Private Shared Function GlifoDoIcone(icone As MessageBoxIcon) As Integer
        Select Case icone
            Case MessageBoxIcon.Asterisk    : Return &HE946  ' Info
            Case MessageBoxIcon.Exclamation : Return &HE7BA  ' Warning
            Case MessageBoxIcon.Hand        : Return &HEA39  ' Error
            Case MessageBoxIcon.Question    : Return &HE897  ' Help/Question
        End Select
        ' Zero is the value Construir uses to mean no icon label should be added.
        Return 0
    End Function

    ''' <summary>
    ''' Only Exclamation and Hand change the header colour. Asterisk, Question and None all keep the
    ''' default dark header.
    ''' </summary>
    Private Shared Function CorDoHeader(icone As MessageBoxIcon) As Color
        Select Case icone
            Case MessageBoxIcon.Exclamation : Return CorHeaderAviso
            Case MessageBoxIcon.Hand        : Return CorHeaderErro
        End Select
        Return CorHeaderPadrao
    End Function

End Class
