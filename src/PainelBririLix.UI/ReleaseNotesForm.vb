' Shows one ReleaseNotesEntry: a version badge with title and formatted date, a scrollable list of
' its Itens, and a Fechar button. Load applies the shared header first, then stacks the blocks top
' to bottom from y = HDR. The list fills the space between its heading and a fixed separator at
' 336. CriarListaItens builds one white row per item inside an auto-scrolling panel. FormatarData
' turns an ISO date into a long Portuguese date when it can. Closing needs no checks: the header
' button, Fechar, Escape and Enter all just close the form.
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports PainelBririlix.Modelo.Entity

''' <summary>
''' Modal que exibe as novidades de uma release.
''' Não requer Updater — funciona independentemente do mecanismo de atualização.
''' </summary>
Public Class ReleaseNotesForm

#Region " Constantes "
    Private Const FORM_W As Integer = 540
    Private Const CONTENT_H As Integer = 400
    Private Const PAD As Integer = 24
    Private Const FOOTER_H As Integer = 64
    ''' <summary>
    ''' Badge size, which also sets where the text beside it and the first separator go.
    ''' </summary>
    Private Const BADGE_W As Integer = 88
    Private Const BADGE_H As Integer = 50
#End Region

#Region " Campos "
    Private ReadOnly _entry As ReleaseNotesEntry
#End Region

#Region " Paleta "
    Private Shared ReadOnly CorFundo As Color = Color.FromArgb(245, 247, 250)
    Private Shared ReadOnly CorAcento As Color = Color.FromArgb(0, 129, 179)
    Private Shared ReadOnly CorAcentoClr As Color = Color.FromArgb(225, 243, 251)
    Private Shared ReadOnly CorTexto As Color = Color.FromArgb(30, 42, 58)
    Private Shared ReadOnly CorSubtexto As Color = Color.FromArgb(100, 120, 140)
    Private Shared ReadOnly CorSeparador As Color = Color.FromArgb(215, 223, 233)
    Private Shared ReadOnly CorItemBullet As Color = Color.FromArgb(0, 129, 179)
    Private Shared ReadOnly CorItemBg As Color = Color.White
#End Region

#Region " Construtor "
    Public Sub New(entry As ReleaseNotesEntry)
        If entry Is Nothing Then Throw New ArgumentNullException(NameOf(entry))
        _entry = entry
        InitializeComponent()
        ' Set before Load so the shared header shows it.
        Me.Text = "Novidades desta versão"
    End Sub
#End Region

#Region " Load "
    Private Sub ReleaseNotesForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        EstiloFormulario.AplicarEstiloModerno(Me, comBotaoFechar:=True)
        Dim y0 As Integer = EstiloFormulario.HDR

        CriarBlocoVersao(y0)

        ' 52 + 50 + 28 = 130: the badge starts 16 under the header and ends at 118, leaving 12
        ' pixels before this separator.
        Dim yAfterBadge As Integer = y0 + BADGE_H + 28
        AdicionarSeparador(yAfterBadge)

        Dim yItens As Integer = yAfterBadge + 14
        Me.Controls.Add(New Label() With {
            .Text = "O que há de novo:",
            .Font = New Font("Segoe UI", 9.5F, FontStyle.Bold),
            .ForeColor = CorTexto,
            .AutoSize = True,
            .Location = New Point(PAD, yItens)
        })

        ' The list runs from 170 to 336 - 8, so alturaLista is 158. The bottom separator at 336
        ' and the button at 351 stay fixed whatever the content.
        Dim listTop As Integer = yItens + 26
        Dim listaBottom As Integer = 336
        Dim alturaLista As Integer = listaBottom - listTop - 8
        CriarListaItens(listTop, alturaLista)

        AdicionarSeparador(listaBottom)

        ' Right-aligned: 540 - 110 - 24 = 406.
        Dim btnFechar As New SimpleButton() With {
            .Text = "Fechar",
            .Size = New Size(110, 34),
            .Location = New Point(FORM_W - 110 - PAD, listaBottom + 15),
            .Cursor = Cursors.Hand
        }
        EstiloFormulario.EstiloAcento(btnFechar)
        AddHandler btnFechar.Click, Sub(s, ev) Me.Close()
        Me.Controls.Add(btnFechar)
    End Sub
#End Region

#Region " Helpers "
    Private Sub CriarBlocoVersao(yBase As Integer)
        Dim pnlBadge As New Panel() With {
            .Location = New Point(PAD, yBase + 16),
            .Size = New Size(BADGE_W, BADGE_H),
            .BackColor = CorAcento
        }
        pnlBadge.Controls.Add(New Label() With {
            .Text = $"v{_entry.Versao}",
            .Font = New Font("Segoe UI", 15.0F, FontStyle.Bold),
            .ForeColor = Color.White,
            .TextAlign = ContentAlignment.MiddleCenter,
            .Dock = DockStyle.Fill
        })
        Me.Controls.Add(pnlBadge)

        ' 24 + 88 + 16 = 128: the text column starts 16 pixels right of the badge.
        Dim xInfo As Integer = PAD + BADGE_W + 16
        ' A blank title falls back to a caption built from the version.
        Me.Controls.Add(New Label() With {
            .Text = If(String.IsNullOrWhiteSpace(_entry.Titulo),
                       $"Painel Zentevo Data {_entry.Versao}",
                       _entry.Titulo),
            .Font = New Font("Segoe UI", 12.0F, FontStyle.Bold),
            .ForeColor = CorTexto,
            .AutoSize = True,
            .Location = New Point(xInfo, yBase + 20)
        })

        ' Empty when the date is blank; see FormatarData for other inputs.
        Me.Controls.Add(New Label() With {
            .Text = FormatarData(_entry.Data),
            .Font = New Font("Segoe UI", 9.0F),
            .ForeColor = CorSubtexto,
            .AutoSize = True,
            .Location = New Point(xInfo, yBase + 44)
        })
    End Sub

    Private Sub CriarListaItens(yInicio As Integer, altura As Integer)
        ' 540 - 48 = 492 wide; AutoScroll adds a vertical scrollbar once rows pass the panel's
        ' height.
        Dim pnlLista As New Panel() With {
            .Location = New Point(PAD, yInicio),
            .Size = New Size(FORM_W - PAD * 2, altura),
            .AutoScroll = True,
            .BackColor = CorFundo
        }
        Me.Controls.Add(pnlLista)

        ' A null or empty list shows a placeholder instead of rows.
        If _entry.Itens Is Nothing OrElse _entry.Itens.Count = 0 Then
            pnlLista.Controls.Add(New Label() With {
                .Text = "(Sem detalhes disponíveis.)",
                .Font = New Font("Segoe UI", 9.0F, FontStyle.Italic),
                .ForeColor = CorSubtexto,
                .AutoSize = True,
                .Location = New Point(0, 4)
            })
            Return
        End If

        ' Rows start at 2 and step by 38 (36 tall plus a 2-pixel gap): 2, 40, 78, 116. A fifth row
        ' ends at 190, past the 158-pixel panel, and brings in the scrollbar.
        Dim y As Integer = 2
        For Each itemTexto In _entry.Itens
            Dim alturaItem As Integer = 36
            ' Room is left for the vertical scrollbar plus 4 pixels, so rows still fit once it
            ' appears.
            Dim pnlItem As New Panel() With {
                .Location = New Point(0, y),
                .Size = New Size(pnlLista.Width - SystemInformation.VerticalScrollBarWidth - 4, alturaItem),
                .BackColor = CorItemBg
            }

            ' Centred vertically: (36 - 8) \ 2 = 14.
            Dim pnlBullet As New Panel() With {
                .Size = New Size(8, 8),
                .Location = New Point(8, (alturaItem - 8) \ 2),
                .BackColor = CorItemBullet
            }
            pnlItem.Controls.Add(pnlBullet)

            ' Starts at 24, just right of the bullet ending at 16. The fixed row height with
            ' MiddleLeft centres a single line.
            Dim lbl As New Label() With {
                .Text = itemTexto,
                .Font = New Font("Segoe UI", 9.5F, FontStyle.Regular),
                .ForeColor = CorTexto,
                .AutoSize = False,
                .Size = New Size(pnlItem.Width - 30, alturaItem),
                .Location = New Point(PAD, 0),
                .TextAlign = ContentAlignment.MiddleLeft
            }
            pnlItem.Controls.Add(lbl)

            ' y is 2 only for the first row, so every later row gets a 1-pixel line along its top
            ' edge.
            If y > 2 Then
                pnlItem.Controls.Add(New Panel() With {
                    .Location = New Point(0, 0),
                    .Size = New Size(pnlItem.Width, 1),
                    .BackColor = CorSeparador
                })
                ' Added last, it would sit behind the label.
                pnlItem.Controls(pnlItem.Controls.Count - 1).BringToFront()
            End If

            pnlLista.Controls.Add(pnlItem)
            y += alturaItem + 2
        Next
    End Sub

    Private Sub AdicionarSeparador(y As Integer)
        Me.Controls.Add(New Panel() With {
            .Location = New Point(0, y),
            .Size = New Size(FORM_W, 1),
            .BackColor = CorSeparador
        })
    End Sub

    ''' <summary>
    ''' Accepts only the exact yyyy-MM-dd form, read with the invariant culture, and rewrites it as
    ''' day, month name and year in Brazilian Portuguese. Blank input gives empty text, and any
    ''' other text is returned unchanged.
    ''' </summary>
    Private Shared Function FormatarData(dataStr As String) As String
        If String.IsNullOrWhiteSpace(dataStr) Then Return String.Empty
        Dim dt As Date
        If DateTime.TryParseExact(dataStr, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
            Return dt.ToString("d 'de' MMMM 'de' yyyy", New CultureInfo("pt-BR"))
        End If
        Return dataStr
    End Function
#End Region

#Region " Eventos "
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' Escape and Enter both close; the key is still passed on to the base handler.
        If e.KeyCode = Keys.Escape OrElse e.KeyCode = Keys.Enter Then Me.Close()
        MyBase.OnKeyDown(e)
    End Sub
#End Region

End Class
