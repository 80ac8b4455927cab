''' <summary>
''' Dialog for editing the parameters of a WMS server connection. The constructor fills the tile
''' size list, Load applies the stored theme colour and shrinks the form to fit its controls, and
''' Paint draws a gradient band behind the buttons. Confirm hides the form only if validation
''' passes, setting Annulla to False, while cancel sets Annulla to True. The form is hidden rather
''' than closed, so Annulla and the entered fields can still be read after either button.
''' </summary>
Public Class FrmEditWMS
    '---------------------------------------------------------
    ' progetto THMappe : contenitore di mappe generato 
    ' da THCreaAtlanti
    '---------------------------------------------------------
    '
    '                    FINESTRA FINALE di MODIFICA PARAMETRI del SERVER WMS
    '
    Public Annulla As Boolean


    Public Sub New()

        ' Chiamata richiesta da Progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        ListTileSize.Items.Add("128")
        ListTileSize.Items.Add("256")
        ListTileSize.Items.Add("512")
        ListTileSize.Items.Add("1024")
        ListTileSize.Items.Add("2048")
        ListTileSize.Items.Add("4096")
    End Sub


    Private Sub FrmEditWMS_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        BackColor = GetColorTheme(1)
        ' fa in modo che il form inizialmente sia grande quanto basta a contenere tutti e soli i controlli
        '   visibili, quindi non agganciati al bordo inferiore e destro del form
        Dim DeltaW As Short = Me.Width - Me.ClientRectangle.Width
        Dim DeltaH As Short = Me.Height - Me.ClientRectangle.Height
        ' Sizes the form to end 9 pixels past BtnConf, adding the border and caption size; for
        ' example, Left 300, Width 80 and DeltaW 16 give a Width of 405.
        Width = BtnConf.Left + BtnConf.Width + DeltaW + 9
        Height = BtnConf.Top + BtnConf.Height + DeltaH + 9
    End Sub

    Private Sub FrmEditWMS_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        ' The band starts 6 pixels above the cancel button and reaches the bottom of the client
        ' area.
        Dim rect As Rectangle = New Rectangle(0, btn_annulla.Top - 6, Me.ClientRectangle.Width, Me.ClientRectangle.Height - btn_annulla.Top + 6)
        ' An angle of 90 degrees makes the gradient vertical, fading from the form colour into
        ' theme colour 2.
        Using linearBrush As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(rect, BackColor, GetColorTheme(2), 90.0F, False)
            e.Graphics.FillRectangle(linearBrush, rect)
        End Using
        Using pen As Pen = New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(pen, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Reads an "R,G,B" string through GetSetting. A missing comma, a non-numeric part or a
    ''' component outside 0–255 makes it fall back to Gray, and an unknown type gives black.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Short) As Color
        ' 1- background form; 2 - background toolbar; 3 - background listbox control
        Dim colorstring As String
        Dim rossostring As Short, verdestring As Short, bluestring As Short
        Try
            Select Case TypeC
                Case 1
                    colorstring = GetSetting("drasanexN", "temigraf", "ClrSfondoWin", "218,222,230")
                Case 2
                    colorstring = GetSetting("drasanexN", "temigraf", "ClrSfondoTb", "47,57,71")
                Case 3
                    colorstring = GetSetting("drasanexN", "temigraf", "ClrSfondoLbl", "47,57,71")
                Case 4
                    colorstring = GetSetting("drasanexN", "temigraf", "ClrTextLbl", "255,255,255")
                Case Else
                    colorstring = "0,0,0"
            End Select
            colorstring = colorstring.Trim
            ' For "218,222,230", the first comma is at index 3, giving 218. The middle part starts
            ' at 4 with length 7−3−1=3, giving 222, and the text after the last comma gives 230.
            rossostring = CInt(colorstring.Substring(0, colorstring.IndexOf(",")))
            verdestring = CInt(colorstring.Substring(colorstring.IndexOf(",") + 1, _
            colorstring.LastIndexOf(",") - colorstring.IndexOf(",") - 1))
            bluestring = CInt(colorstring.Substring(colorstring.LastIndexOf(",") + 1))
            GetColorTheme = Color.FromArgb(rossostring, verdestring, bluestring)
        Catch
            GetColorTheme = Color.Gray
        End Try
    End Function

    Private Sub BtnConf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnConf.Click
        If VerificaDati() Then
            Annulla = False
            Me.Hide()
        End If
    End Sub

    Private Sub btn_annulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_annulla.Click
        Annulla = True
        Me.Hide()
    End Sub

    Private Function VerificaDati() As Boolean

        ' Fields are checked in order, and only the first empty one is reported. Text made only of
        ' spaces counts as filled.
        VerificaDati = True
        If TxtNomeServer.Text = "" Then
            MessageBox.Show("Inserire il nome della connessione", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If TxtWMS_ver.Text = "" Then
            MessageBox.Show("Inserire la versione del server WMS", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If TxtStriConn.Text = "" Then
            MessageBox.Show("Inserire la stringa di connessione", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

    End Function

End Class
