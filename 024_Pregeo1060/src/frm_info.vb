''' <summary>
''' Sizes an information dialog around its close button on load, then paints it: a light grey
''' 60-pixel top band with an icon, a white-to-grey gradient behind the button, and a dark grey top
''' border.
''' </summary>
Public Class frm_info

    Private Sub frm_info_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The difference between the outer size and the client size is the border and title bar
        ' allowance, so the client area ends 12 pixels past the close button.
        Dim lb_width As Int16 = Width - ClientRectangle.Width
        Dim lb_height As Int16 = Height - ClientRectangle.Height
        Me.Width = Me.btnClose.Left + Me.btnClose.Width + lb_width + 12
        Me.Height = Me.btnClose.Top + Me.btnClose.Height + lb_height + 12
    End Sub

    Private Sub frm_info_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        '-- parte superiore -----------------------------------------------------------------------------------------
        Using sbr As New SolidBrush(Color.FromArgb(255, 240, 240, 240))
            e.Graphics.FillRectangle(sbr, 0, 0, Me.ClientRectangle.Width, 60)
            ' The labels take the band colour so they blend into it.
            Me.lbl_istruz.BackColor = sbr.Color
            Me.lbl_info_lib.BackColor = sbr.Color
            Using bmp As Image = My.Resources.info_48_b
                e.Graphics.DrawImage(bmp, 10, 4, 48, 48)
            End Using
        End Using

        '-- parte inferiore ---------------------------------------------------------------
        Dim rec As New Rectangle(0, Me.btnClose.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - Me.btnClose.Top + 6)
        ' An angle of 90 runs the gradient from top to bottom, starting 6 pixels above the close
        ' button.
        Using myLinearGradientBrush As New System.Drawing.Drawing2D.LinearGradientBrush(rec, Color.FromArgb(255, 255, 255, 255), Color.FromArgb(255, 180, 180, 180), 90, False)
            e.Graphics.FillRectangle(myLinearGradientBrush, rec)
        End Using

        Using pn1 As New Pen(Color.DarkGray, 1)
            '-- bordo superiore ----------------------------------------------
            e.Graphics.DrawLine(pn1, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub


End Class
