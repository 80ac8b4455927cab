''' <summary>
''' Lists the relation template files with extensions .rt1, .rt2, .rt3 and .rt4 found in
''' Relazioni\Confini under a resource folder, one ListView per extension on its own tab. The user
''' can open, create or delete them. ResDir must be set before the form is shown, because the Shown
''' handler loads the lists from that folder at once, and every action builds its paths from the
''' same field. Edit, new and delete each use the selected tab's AccessibleName to choose which list
''' and which name box to act on. Each then builds a full path and either passes it to a ShowEditor
''' instance or deletes the file. New and delete then reload all four lists.
''' </summary>
Public Class FrmRelConfini

    ''' <summary>
    ''' Base folder that every relation path on this form starts from. It is also copied into each
    ''' ShowEditor instance this form creates.
    ''' </summary>
    Private ThpResDir As String

    ''' <summary>
    ''' Has no getter. Callers must assign it before showing the form, because the constructor runs
    ''' before any assignment and loading happens later, in FrmRelConfini_Shown.
    ''' </summary>
    Public WriteOnly Property ResDir() As String
        Set(ByVal Value As String)
            ThpResDir = Value
        End Set
    End Property

    ''' <summary>
    ''' Gives the four lists the same setup: details view, full-row selection, grid lines, single
    ''' selection, and two columns for the file name (320 px) and the creation time (150 px).
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ListRel1.View = View.Details
        ListRel1.FullRowSelect = True
        ListRel1.GridLines = True
        ' Every handler reads only the first selected item, so single selection keeps the name in
        ' the text box the same as the file that gets edited or deleted.
        ListRel1.MultiSelect = False

        ' Aggiungi colonne alla ListView
        ListRel1.Columns.Add("Nome relazione tipo", 320, HorizontalAlignment.Left)
        ' Column order must match CaricaRelazioniTipo, which adds the file name as the item text
        ' and the creation time as its first subitem.
        ListRel1.Columns.Add("Data e Ora creazione", 150, HorizontalAlignment.Left)

        ' Impostazioni ListView per la visualizzazione in dettaglio
        ListRel2.View = View.Details
        ListRel2.FullRowSelect = True
        ListRel2.GridLines = True
        ListRel2.MultiSelect = False

        ' Aggiungi colonne alla ListView
        ListRel2.Columns.Add("Nome relazione tipo", 320, HorizontalAlignment.Left)
        ListRel2.Columns.Add("Data e Ora creazione", 150, HorizontalAlignment.Left)

        ' Impostazioni ListView per la visualizzazione in dettaglio
        ListRel3.View = View.Details
        ListRel3.FullRowSelect = True
        ListRel3.GridLines = True
        ListRel3.MultiSelect = False

        ' Aggiungi colonne alla ListView
        ListRel3.Columns.Add("Nome relazione tipo", 320, HorizontalAlignment.Left)
        ListRel3.Columns.Add("Data e Ora creazione", 150, HorizontalAlignment.Left)

        ' Impostazioni ListView per la visualizzazione in dettaglio
        ListRel4.View = View.Details
        ListRel4.FullRowSelect = True
        ListRel4.GridLines = True
        ListRel4.MultiSelect = False

        ' Aggiungi colonne alla ListView
        ListRel4.Columns.Add("Nome relazione tipo", 320, HorizontalAlignment.Left)
        ListRel4.Columns.Add("Data e Ora creazione", 150, HorizontalAlignment.Left)

    End Sub

    ''' <summary>
    ''' Sets the themed background, then resizes the window so its client area ends 6 px to the
    ''' right of and below btnAnnulla.
    ''' </summary>
    Private Sub FrmRelConfini_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Imposta il colore di sfondo
        Me.BackColor = GetColorTheme(1)

        Dim vbX As Short
        Dim vbY As Short
        ' vbX and vbY measure the border and title-bar size around the client area. For example, a
        ' button with Left 400 and Width 90 and a border difference of 16 gives a window width of
        ' 400+90+16+6 = 512.
        vbX = Me.Width - Me.ClientRectangle.Width
        vbY = Me.Height - Me.ClientRectangle.Height
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + vbX + 6
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + vbY + 6

    End Sub

    ''' <summary>
    ''' Draws a 1 px dark gray line along the top edge of the client area. It is drawn in Paint so
    ''' it reappears after every repaint.
    ''' </summary>
    Private Sub FrmRelConfini_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        Using pen1 As New Pen(Color.DarkGray, 1)
            e.Graphics.DrawLine(pen1, 0, 0, ClientRectangle.Width, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Copies the text of the first selected item into TxtNameRel1. The loop exits after one pass,
    ''' and it does nothing when the click leaves no item selected.
    ''' </summary>
    Private Sub ListRel1_MouseClick(sender As Object, e As MouseEventArgs) Handles ListRel1.MouseClick
        Dim VbCont As Integer
        For VbCont = 0 To ListRel1.SelectedItems.Count - 1
            TxtNameRel1.Text = ListRel1.SelectedItems(VbCont).Text
            Exit For
        Next

    End Sub

    ''' <summary>
    ''' Loading here, not in the constructor, means ResDir has already been assigned by the time the
    ''' folder is read.
    ''' </summary>
    Private Sub FrmRelConfini_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        CaricaRelazioniTipo()
    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs) Handles btnAnnulla.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the selected template of the active tab in the editor.
    ''' </summary>
    Private Sub BtnEdirRel_Click(sender As Object, e As EventArgs) Handles BtnEdirRel.Click
        EditaRelazioneTecnica()
    End Sub

    ''' <summary>
    ''' Creates a new template named from the active tab's name box.
    ''' </summary>
    Private Sub BtnNewRel_Click(sender As Object, e As EventArgs) Handles BtnNewRel.Click
        NuovaRelazioneTecnica()
    End Sub

    Private Sub BtnCancRel_Click(sender As Object, e As EventArgs) Handles BtnCancRel.Click
        CancellaRelazione()
    End Sub

    ''' <summary>
    ''' Rebuilds all four lists from scratch, each from its own extension in the same folder. If the
    ''' folder is missing, it warns the user and returns before clearing anything, so the lists keep
    ''' what they showed before.
    ''' </summary>
    Private Sub CaricaRelazioniTipo()
        If Not IO.Directory.Exists(ThpResDir & "\Relazioni\Confini") Then
            MessageBox.Show("Percorso relazioni non trovato, ripetere l'installazione del programma", "Attenzione",
                             MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim VbcartRel As New IO.DirectoryInfo(ThpResDir & "\Relazioni\Confini")
        Dim VbfileList() As IO.FileInfo = VbcartRel.GetFiles("*.rt1")
        ListRel1.Items.Clear()
        Dim VbFile As IO.FileInfo
        ' i tracks the index of the item just added, so the creation time goes onto that row.
        ' After each Add, i - 1 equals the last index.
        Dim i As Short = 0
        For Each VbFile In VbfileList
            i = i + 1
            ListRel1.Items.Add(VbFile.Name)
            ' The creation time is a Date value turned into the subitem text by implicit
            ' conversion.
            ListRel1.Items(i - 1).SubItems.Add(VbFile.CreationTime)
        Next
        Dim VbFileList2() As IO.FileInfo = VbcartRel.GetFiles("*.rt2")
        ListRel2.Items.Clear()
        ' The counter is reset because each list's items are indexed from 0 again.
        i = 0
        For Each VbFile In VbFileList2
            i = i + 1
            ListRel2.Items.Add(VbFile.Name)
            ListRel2.Items(i - 1).SubItems.Add(VbFile.CreationTime)
        Next
        Dim VbFileList3() As IO.FileInfo = VbcartRel.GetFiles("*.rt3")
        ListRel3.Items.Clear()
        i = 0
        For Each VbFile In VbFileList3
            i = i + 1
            ListRel3.Items.Add(VbFile.Name)
            ListRel3.Items(i - 1).SubItems.Add(VbFile.CreationTime)
        Next
        Dim VbFileList4() As IO.FileInfo = VbcartRel.GetFiles("*.rt4")
        ListRel4.Items.Clear()
        i = 0
        For Each VbFile In VbFileList4
            i = i + 1
            ListRel4.Items.Add(VbFile.Name)
            ListRel4.Items(i - 1).SubItems.Add(VbFile.CreationTime)
        Next

    End Sub

    ''' <summary>
    ''' Finds the active tab, requires a selected item there, shows its name in that tab's name box,
    ''' and opens the full path in a ShowEditor with the arguments shown. It does not reload the
    ''' lists afterwards.
    ''' </summary>
    Private Sub EditaRelazioneTecnica()
        Dim VbcodRel As String = ""
        'CONTROLLO SU CHE TABELLA E' ATTIVO
        If TabRelazioni.SelectedTab.AccessibleName = "TabRelTipo1" Then
            If ListRel1.SelectedItems.Count = 0 Then
                MessageBox.Show("Selezionare una relazione tipo dalla lista", "Attenzione",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            For VbCont = 0 To ListRel1.SelectedItems.Count - 1
                VbcodRel = ThpResDir & "\Relazioni\Confini\" & ListRel1.SelectedItems(VbCont).Text
                TxtNameRel1.Text = ListRel1.SelectedItems(VbCont).Text
                Exit For
            Next
            'CONTROLLO SU CHE TABELLA E' ATTIVO
        ElseIf TabRelazioni.SelectedTab.AccessibleName = "TabRelTipo2" Then
            If ListRel2.SelectedItems.Count = 0 Then
                MessageBox.Show("Selezionare una relazione tipo dalla lista", "Attenzione",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            For VbCont = 0 To ListRel2.SelectedItems.Count - 1
                VbcodRel = ThpResDir & "\Relazioni\Confini\" & ListRel2.SelectedItems(VbCont).Text
                TxtNameRel2.Text = ListRel2.SelectedItems(VbCont).Text
                Exit For
            Next
            'CONTROLLO SU CHE TABELLA E' ATTIVO
        ElseIf TabRelazioni.SelectedTab.AccessibleName = "TabRelTipo3" Then
            If ListRel3.SelectedItems.Count = 0 Then
                MessageBox.Show("Selezionare una relazione tipo dalla lista", "Attenzione",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            For VbCont = 0 To ListRel3.SelectedItems.Count - 1
                VbcodRel = ThpResDir & "\Relazioni\Confini\" & ListRel3.SelectedItems(VbCont).Text
                TxtNameRel3.Text = ListRel3.SelectedItems(VbCont).Text
                Exit For
            Next
            'CONTROLLO SU CHE TABELLA E' ATTIVO
        ElseIf TabRelazioni.SelectedTab.AccessibleName = "TabRelTipo4" Then
            If ListRel4.SelectedItems.Count = 0 Then
                MessageBox.Show("Selezionare una relazione tipo dalla lista", "Attenzione",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            For VbCont = 0 To ListRel4.SelectedItems.Count - 1
                VbcodRel = ThpResDir & "\Relazioni\Confini\" & ListRel4.SelectedItems(VbCont).Text
                TxtNameRel4.Text = ListRel4.SelectedItems(VbCont).Text
                Exit For
            Next
        End If
        ' Covers a tab whose AccessibleName matches no branch: the path stays empty and no editor
        ' is opened.
        If VbcodRel = "" Then Exit Sub
        ' The editor gets the same resource folder. It is disposed as soon as VisualizzaEditor
        ' returns.
        Dim VbEditorRel As New ShowEditor
        VbEditorRel.ThpResDir = ThpResDir
        VbEditorRel.VisualizzaEditor(VbcodRel, 8, Nothing, 0, 0)
        VbEditorRel.Dispose()

    End Sub

    ''' <summary>
    ''' Turns the active tab's name box text into a file name, rejects names that already exist,
    ''' opens the editor on the new path, and then reloads the lists so a saved file appears.
    ''' </summary>
    Private Sub NuovaRelazioneTecnica()
        Dim VbcodRel As String = ""
        Dim VbNome As String
        'CONTROLLO SU CHE TABELLA E' ATTIVO
        If TabRelazioni.SelectedTab.AccessibleName = "TabRelTipo1" Then
            ' Only an exactly empty box is rejected. Two spaces pass this check and become
            ' "__.rt1" after the steps below.
            If TxtNameRel1.Text = "" Then
                MessageBox.Show("Inserire il nome della nuova relazione nel campo 'Nome relazione'", "Attenzione",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            'CONTROLLO FORMATO NOME FILE
            VbNome = TxtNameRel1.Text.ToLower
            ' Lowercasing first makes the extension check ignore case: "Muro.RT1" becomes
            ' "muro.rt1" with nothing appended. A name typed on tab 1 as "x.rt2" becomes
            ' "x.rt2.rt1".
            If Not VbNome.EndsWith(".rt1") Then VbNome &= ".rt1"
            ' Space, colon, both slashes, =, ;, comma, + and * all become underscores, so the name
            ' cannot add a subfolder. "Muro Est/A" gives "muro_est_a.rt1".
            VbNome = VbNome.Replace(" ", "_").Replace(":", "_").Replace("\", "_").Replace("/", "_").Replace("=", "_").Replace(";", "_").Replace(",", "_").Replace("+", "_").Replace("*", "_")
            ' Writes the final name back so the user sees exactly which file name was used.
            TxtNameRel1.Text = VbNome
            VbcodRel = ThpResDir & "\Relazioni\Confini\" & VbNome
            ' Duplicate names are refused here, not overwritten. The user is told to pick another
            ' name or edit the existing template.
            If IO.File.Exists(VbcodRel) = True Then
                MessageBox.Show("Il nome della relazione inserito esiste già. Cambiare nome o modificare la relazione esistente", "Attenzione",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            'CONTROLLO SU CHE TABELLA E' ATTIVO
        ElseIf TabRelazioni.SelectedTab.AccessibleName = "TabRelTipo2" Then
            If TxtNameRel2.Text = "" Then
                MessageBox.Show("Inserire il nome della nuova relazione nel campo 'Nome relazione'", "Attenzione",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            'CONTROLLO FORMATO NOME FILE
            VbNome = TxtNameRel2.Text.ToLower
            If Not VbNome.EndsWith(".rt2") Then VbNome &= ".rt2"
            VbNome = VbNome.Replace(" ", "_").Replace(":", "_").Replace("\", "_").Replace("/", "_").Replace("=", "_").Replace(";", "_").Replace(",", "_").Replace("+", "_").Replace("*", "_")
            TxtNameRel2.Text = VbNome
            VbcodRel = ThpResDir & "\Relazioni\Confini\" & VbNome
            If IO.File.Exists(VbcodRel) = True Then
                MessageBox.Show("Il nome della relazione inserito esiste già. Cambiare nome o modificare la relazione esistente", "Attenzione",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            'CONTROLLO SU CHE TABELLA E' ATTIVO
        ElseIf TabRelazioni.SelectedTab.AccessibleName = "TabRelTipo3" Then
            If TxtNameRel3.Text = "" Then
                MessageBox.Show("Inserire il nome della nuova relazione nel campo 'Nome relazione'", "Attenzione",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            'CONTROLLO FORMATO NOME FILE
            VbNome = TxtNameRel3.Text.ToLower
            If Not VbNome.EndsWith(".rt3") Then VbNome &= ".rt3"
            VbNome = VbNome.Replace(" ", "_").Replace(":", "_").Replace("\", "_").Replace("/", "_").Replace("=", "_").Replace(";", "_").Replace(",", "_").Replace("+", "_").Replace("*", "_")
            TxtNameRel3.Text = VbNome
            VbcodRel = ThpResDir & "\Relazioni\Confini\" & VbNome
            If IO.File.Exists(VbcodRel) = True Then
                MessageBox.Show("Il nome della relazione inserito esiste già. Cambiare nome o modificare la relazione esistente", "Attenzione",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            'CONTROLLO SU CHE TABELLA E' ATTIVO
        ElseIf TabRelazioni.SelectedTab.AccessibleName = "TabRelTipo4" Then
            If TxtNameRel4.Text = "" Then
                MessageBox.Show("Inserire il nome della nuova relazione nel campo 'Nome relazione'", "Attenzione",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            'CONTROLLO FORMATO NOME FILE
            VbNome = TxtNameRel4.Text.ToLower
            If Not VbNome.EndsWith(".rt4") Then VbNome &= ".rt4"
            VbNome = VbNome.Replace(" ", "_").Replace(":", "_").Replace("\", "_").Replace("/", "_").Replace("=", "_").Replace(";", "_").Replace(",", "_").Replace("+", "_").Replace("*", "_")
            TxtNameRel4.Text = VbNome
            VbcodRel = ThpResDir & "\Relazioni\Confini\" & VbNome
            If IO.File.Exists(VbcodRel) = True Then
                MessageBox.Show("Il nome della relazione inserito esiste già. Cambiare nome o modificare la relazione esistente", "Attenzione",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If
        ' Reached with an empty path only when no tab branch matched.
        If VbcodRel = "" Then Exit Sub

        Dim VbEditorRel As New ShowEditor
        VbEditorRel.ThpResDir = ThpResDir
        VbEditorRel.VisualizzaEditor(VbcodRel, 8, Nothing, 0, 0)
        VbEditorRel.Dispose()
        ' Reloads after the editor returns, so a file written under the new name shows up in its
        ' list.
        CaricaRelazioniTipo()

    End Sub

    ''' <summary>
    ''' Uses the same selection rules as EditaRelazioneTecnica. It keeps the bare file name in
    ''' VbcodRel2 for the confirmation text and the full path in VbcodRel for the delete.
    ''' </summary>
    Private Sub CancellaRelazione()
        Dim VbcodRel As String = ""
        Dim VbcodRel2 As String = ""
        'CONTROLLO SU CHE TABELLA E' ATTIVO
        If TabRelazioni.SelectedTab.AccessibleName = "TabRelTipo1" Then
            If ListRel1.SelectedItems.Count = 0 Then
                MessageBox.Show("Selezionare una relazione tipo dalla lista", "Attenzione",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            For VbCont = 0 To ListRel1.SelectedItems.Count - 1
                VbcodRel = ThpResDir & "\Relazioni\Confini\" & ListRel1.SelectedItems(VbCont).Text
                TxtNameRel1.Text = ListRel1.SelectedItems(VbCont).Text
                VbcodRel2 = ListRel1.SelectedItems(VbCont).Text
                Exit For
            Next
            'CONTROLLO SU CHE TABELLA E' ATTIVO
        ElseIf TabRelazioni.SelectedTab.AccessibleName = "TabRelTipo2" Then
            If ListRel2.SelectedItems.Count = 0 Then
                MessageBox.Show("Selezionare una relazione tipo dalla lista", "Attenzione",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            For VbCont = 0 To ListRel2.SelectedItems.Count - 1
                VbcodRel = ThpResDir & "\Relazioni\Confini\" & ListRel2.SelectedItems(VbCont).Text
                TxtNameRel2.Text = ListRel2.SelectedItems(VbCont).Text
                VbcodRel2 = ListRel2.SelectedItems(VbCont).Text
                Exit For
            Next
            'CONTROLLO SU CHE TABELLA E' ATTIVO
        ElseIf TabRelazioni.SelectedTab.AccessibleName = "TabRelTipo3" Then
            If ListRel3.SelectedItems.Count = 0 Then
                MessageBox.Show("Selezionare una relazione tipo dalla lista", "Attenzione",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            For VbCont = 0 To ListRel3.SelectedItems.Count - 1
                VbcodRel = ThpResDir & "\Relazioni\Confini\" & ListRel3.SelectedItems(VbCont).Text
                TxtNameRel3.Text = ListRel3.SelectedItems(VbCont).Text
                VbcodRel2 = ListRel3.SelectedItems(VbCont).Text
                Exit For
            Next
            'CONTROLLO SU CHE TABELLA E' ATTIVO
        ElseIf TabRelazioni.SelectedTab.AccessibleName = "TabRelTipo4" Then
            If ListRel4.SelectedItems.Count = 0 Then
                MessageBox.Show("Selezionare una relazione tipo dalla lista", "Attenzione",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            For VbCont = 0 To ListRel4.SelectedItems.Count - 1
                VbcodRel = ThpResDir & "\Relazioni\Confini\" & ListRel4.SelectedItems(VbCont).Text
                TxtNameRel4.Text = ListRel4.SelectedItems(VbCont).Text
                VbcodRel2 = ListRel4.SelectedItems(VbCont).Text
                Exit For
            Next
        End If
        If VbcodRel = "" Then Exit Sub

        ' Asks for confirmation, showing the bare name on a second line. The file is deleted and
        ' the lists reloaded only on Yes. IO.File.Delete is not wrapped in a Try here.
        If MessageBox.Show("Confermi la cancellazione della relazione tecnica" & vbCrLf & VbcodRel2 & " ?", "Cancella relazione",
        MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            IO.File.Delete(VbcodRel)
            CaricaRelazioniTipo()
        End If

    End Sub

    ''' <summary>
    ''' Maps TypeC 1 to 4 to a setting key, each passed with an RGB string as second argument; any
    ''' other value uses "0,0,0". The result is parsed as three comma-separated components. Any
    ''' failure while reading or parsing returns Color.Gray. This form only asks for TypeC 1.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Short) As Color
        'RESTITUISCE IL COLORE SALVATO NELL'XML PER IL TEMA SELEZIONATO
        Try
            Dim VbSp As String
            Dim VbR As Short
            Dim VbG As Short
            Dim VbB As Short
            Select Case TypeC
                Case 1
                    VbSp = ConfigLib.ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    VbSp = ConfigLib.ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    VbSp = ConfigLib.ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    VbSp = ConfigLib.ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    VbSp = "0,0,0"
            End Select
            ' Trim removes only outer spaces. Inner spaces such as "218, 222,230" still convert,
            ' because CInt accepts leading blanks.
            VbSp = VbSp.Trim
            VbR = CInt(VbSp.Substring(0, VbSp.IndexOf(",")))
            ' The green part lies between the first and the last comma. For "218,222,230", IndexOf
            ' is 3 and LastIndexOf is 7, so the result is Substring(4, 7-3-1) = "222".
            VbG = CInt(VbSp.Substring(VbSp.IndexOf(",") + 1, VbSp.LastIndexOf(",") - VbSp.IndexOf(",") - 1))
            VbB = CInt(VbSp.Substring(VbSp.LastIndexOf(",") + 1))
            GetColorTheme = Color.FromArgb(VbR, VbG, VbB)
        Catch ex As Exception
            ' Also reached with a single comma such as "10,20", where the green length is 2-2-1 =
            ' -1. It is likewise reached when a component is outside 0 to 255 and FromArgb throws.
            GetColorTheme = Color.Gray
        End Try

    End Function

End Class
