''' <summary>
''' Gives borderless forms a shared look. AplicarEstiloModerno removes the system frame, paints the
''' background and adds a dark header band HDR pixels tall showing the form's current Text, with an
''' optional close button. Two helpers colour DevExpress SimpleButtons as primary or secondary.
''' Forms call AplicarEstiloModerno once in Load, after Text is set, and then lay out their own
''' controls from y = HDR.
''' </summary>
Module EstiloFormulario

    Friend Const HDR As Integer = 52

    Private ReadOnly CorHeader As Color = Color.FromArgb(30, 42, 58)
    Private ReadOnly CorFundo As Color = Color.FromArgb(245, 247, 250)
    Private ReadOnly CorAcento As Color = Color.FromArgb(0, 129, 179)
    Private ReadOnly CorBtnSec As Color = Color.FromArgb(220, 226, 234)
    Private ReadOnly CorTextoSec As Color = Color.FromArgb(30, 42, 58)
    Private ReadOnly CorHeaderHover As Color = Color.FromArgb(46, 58, 74)

    Friend Sub AplicarEstiloModerno(form As Form, Optional comBotaoFechar As Boolean = False)
        ' Read first; the header shows it, so Text must already be set.
        Dim titulo As String = form.Text
        form.FormBorderStyle = FormBorderStyle.None
        form.BackColor = CorFundo
        form.StartPosition = FormStartPosition.CenterScreen

        ' Only controls present at call time move down by HDR. Controls added later must
        ' offset themselves. Controls anchored only to the bottom already move down with the
        ' client height below.
        For Each ctrl As Control In form.Controls
            If (ctrl.Anchor And AnchorStyles.Top) = AnchorStyles.Top Then ctrl.Top += EstiloFormulario.HDR
        Next
        ' Example: a client height of 200 becomes 252, so shifted controls keep their original
        ' room below the header.
        form.ClientSize = New Size(form.ClientSize.Width, form.ClientSize.Height + EstiloFormulario.HDR)

        Dim pnlHeader As New Panel() With {
        .Size = New Size(form.ClientSize.Width, EstiloFormulario.HDR),
        .Location = New Point(0, 0),
        .BackColor = CorHeader
    }

        Dim lbl As New Label() With {
        .Text = titulo,
        .ForeColor = Color.White,
        .Font = New Font("Segoe UI", 11.0F, FontStyle.Regular),
        .AutoSize = True,
        .Location = New Point(16, 14)
    }
        pnlHeader.Controls.Add(lbl)

        If comBotaoFechar Then
            ' A 36-pixel button 8 from the top, centred in the 52-pixel band (8 + 36 + 8), 4
            ' pixels from the right edge.
            Dim btnFechar As New Button() With {
            .Text = "✕",
            .ForeColor = Color.White,
            .BackColor = Color.Transparent,
            .FlatStyle = FlatStyle.Flat,
            .Size = New Size(36, 36),
            .Location = New Point(form.ClientSize.Width - 40, 8),
            .Font = New Font("Segoe UI", 11.0F, FontStyle.Regular),
            .Cursor = Cursors.Hand
        }
            btnFechar.FlatAppearance.BorderSize = 0
            btnFechar.FlatAppearance.MouseOverBackColor = CorHeaderHover
            ' Goes through form.Close, so any OnFormClosing override on that form still decides.
            AddHandler btnFechar.Click, Sub(s, ev) form.Close()
            pnlHeader.Controls.Add(btnFechar)
        End If

        form.Controls.Add(pnlHeader)
        ' Added last, the header would be at the back of the z-order; bringing it to the front
        ' keeps it above anything overlapping the band.
        pnlHeader.BringToFront()
    End Sub

    Friend Sub EstiloAcento(btn As DevExpress.XtraEditors.SimpleButton)
        btn.Appearance.BackColor = CorAcento
        btn.Appearance.ForeColor = Color.White
        ' Without the Use flags, DevExpress ignores these Appearance colours and the button keeps
        ' its skin colours.
        btn.Appearance.Options.UseBackColor = True
        btn.Appearance.Options.UseForeColor = True
    End Sub

    Friend Sub EstiloSecundario(btn As DevExpress.XtraEditors.SimpleButton)
        btn.Appearance.BackColor = CorBtnSec
        btn.Appearance.ForeColor = CorTextoSec
        btn.Appearance.Options.UseBackColor = True
        btn.Appearance.Options.UseForeColor = True
    End Sub

End Module
