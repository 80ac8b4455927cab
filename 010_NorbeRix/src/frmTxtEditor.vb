Imports Language.Lingue.ModGlobalTranslate
Imports ConfigLib.ConfigManager
Imports System.Windows.Forms.Control

Public Class frmTxtEditor

    #Region " Legge il percorso del file da editare "
    Private _FileLoad As String
    Public Property FileLoad() As String
        Get
            Return _FileLoad
        End Get
        Set(ByVal value As String)
            _FileLoad = value
        End Set
    End Property
    #End Region

    #Region " Variabili "
    ''' <summary>
    ''' The language is read once when the form is created.
    ''' </summary>
    Private striLingua As String = GetSetting("Language", "ITA")
    #End Region

    #Region " Routine di Init "
    ''' <summary>
    ''' Translation runs after InitializeComponent so the designer texts exist to be translated.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        'Chiamo la routine che permette di tradurre in automatico tutti gli oggetti del Form
        TraduciInterfaccia()
    End Sub
    #End Region

    #Region " Carica file all' interno del controlllo "
    Private Sub frmTxtEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Cursor.Current = Cursors.WaitCursor
        ' The automatic scaling to the font resizes the form before its controls, so the controls
        ' that the Resize handler has placed for the new size get scaled once more: place them again.
        frmTxtEditor_Resize(Me, EventArgs.Empty)
        Try
            TextBox.SuspendLayout()
            TextBox.Font = New Font("Courier New", 12, FontStyle.Regular)
            ' The strip uses the same font as the text so each number lines up with its text row.
            LblRows.Font = TextBox.Font
            ' Any load failure is shown as a warning and the form stays open with the text it
            ' already had.
            TextBox.LoadFile(FileLoad, RichTextBoxStreamType.PlainText)
            TextBox.ResumeLayout()
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        ' The catch does not rethrow, so the cursor is restored on both success and failure.
        Cursor.Current = Cursors.Default
    End Sub
    #End Region

    #Region " Routine per chiudere il Form "
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
        MyBase.Dispose()
    End Sub

    Private Sub frmTxtEditor_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        TextBox.SuspendLayout()
        ' This leaves room below the text for the buttons plus a 9 px margin. With a client height
        ' of 551, button height 40 and top 3, the height is 551 - 40 - 3 - 9 = 499.
        TextBox.Height = Me.ClientSize.Height - btnClose.Height - TextBox.Top - 9
        LblRows.Height = TextBox.Height
        TextBox.Width = Me.ClientSize.Width - TextBox.Left - 3
        ' The Close button's right edge sits 16 px inside the text box's right edge. The Save
        ' button is placed 6 px to its left.
        btnClose.Left = TextBox.Left + TextBox.Width - btnClose.Width - 16
        btnClose.Top = TextBox.Top + TextBox.Height + 3
        BtnSalva.Top = btnClose.Top
        BtnSalva.Left = btnClose.Left - BtnSalva.Width - 6
        ' The checkbox follows the number strip, 19 px below it, so it stays level with the
        ' buttons.
        OpRighe.Top = LblRows.Top + LblRows.Height + 19
        TextBox.ResumeLayout()
    End Sub
    #End Region

    #Region " Routines per Visualizzare i numeri di riga "
    Private Sub NumeriRiga()
        ' visualizza i numeri di riga nell' etichetta LblRows
        Dim intTextBoxLineCount As Integer
        ' When the box is unchecked the strip is not touched here. The CheckedChanged handler is
        ' what clears it.
        If OpRighe.Checked Then
            Dim I As Integer
            Dim strNumLines As String = ""
            Dim intTextBoxFrom As Integer = TextBox.GetLineFromCharIndex(TextBox.GetCharIndexFromPosition(New Point(1, 1)))
            intTextBoxLineCount = TextBox.GetLineFromCharIndex(TextBox.GetCharIndexFromPosition(New Point(1, TextBox.Height - 3)))
            For I = intTextBoxFrom To intTextBoxLineCount
                ' Line indexes are zero-based, so one is added. Each number ends with a line
                ' break, matching one text row.
                strNumLines &= (I + 1).ToString.Trim & vbCrLf
            Next
            LblRows.Text = strNumLines
        End If
    End Sub

    Private Sub TextBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox.Resize
        NumeriRiga()
    End Sub
    Private Sub TextBox_VScroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox.VScroll
        ' Se scorre la Richtextbox aggiorna il numero delle righe visibili
        NumeriRiga()
    End Sub
    Private Sub OpRighe_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpRighe.CheckedChanged
        ' Visualizza o meno i numeri di riga  visibili
        If OpRighe.Checked Then
            NumeriRiga()
        Else
            LblRows.Text = ""
        End If
    End Sub
    #End Region

    #Region " Salva il file su un diverso nome "
    Private Sub SalvaSuFile()
        Using s As New SaveFileDialog
            s.FileName = ""
            s.Filter = "File di testo (*.txt)|*.txt|File ASCII generico (*.*)|*.*"
            s.FilterIndex = 0
            If s.ShowDialog = DialogResult.OK Then
                ' Salva il contenuto
                Using ss As New IO.StreamWriter(s.FileName, False, System.Text.Encoding.Default)
                    ss.Write(Me.TextBox.Text)
                End Using
            End If
        End Using

    End Sub

    Private Sub BtnSalva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSalva.Click
        SalvaSuFile()
    End Sub

    #End Region


    #Region " Salva il file su se stesso "
    Private Sub SalvaFileDirettamente()
        ' The original is overwritten only if its path still exists. Otherwise the double-click
        ' does nothing and shows no message.
        If IO.File.Exists(FileLoad) Then
            If MessageBox.Show(TradGlob.Traduci("Salvare il file modificato ?", striLingua, "TabMsg"), TradGlob.Traduci("Salva file", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' Salva il contenuto
                Using ss As New IO.StreamWriter(FileLoad, False, System.Text.Encoding.Default)
                    ss.Write(Me.TextBox.Text)
                End Using
            End If
        End If
    End Sub

    Private Sub LblRows_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LblRows.DoubleClick
        ' Salva il file aperto sovrascrivendolo
        SalvaFileDirettamente()

    End Sub

    #End Region


    #Region " Routine per tradurre oggetti e controlli del form "
    ''' <summary>
    ''' Esegue la traduzione automatica del Form
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TraduciInterfaccia()
        ' Traduce il titolo del form
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        ' Traduce in automatico tutti i controlli del form
        TraduciControlli(Me.Controls)

        ' questa sezione effettua la traduzione di tutti i tasti della toolstrip del form
        If TypeOf Me Is Form Then
            With Me
                ' Only top-level controls are scanned here. Nested tool strips are reached through
                ' TraduciControlli.
                For Each ctr As Object In .Controls
                    If TypeOf ctr Is ToolStrip Then
                        TraduciToolStrip(DirectCast(ctr, ToolStrip))
                    End If
                    If TypeOf ctr Is ToolStripMenuItem Then
                        TraduciToolStripMenuItems(DirectCast(ctr, ToolStripMenuItem))
                    End If
                Next
            End With
        End If
    End Sub
    ' traduce tutti i controlli del form corrente
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
        For Each c As Control In controls
            ' Only the first matching type is translated. Child controls are visited below
            ' whatever the type.
            Select Case True
                Case TypeOf c Is Button
                    c.Text = TradGlob.TraduciDaMemoria(c.Text)
                Case TypeOf c Is Label
                    c.Text = TradGlob.TraduciDaMemoria(c.Text)
                Case TypeOf c Is CheckBox
                    c.Text = TradGlob.TraduciDaMemoria(c.Text)
                Case TypeOf c Is RadioButton
                    c.Text = TradGlob.TraduciDaMemoria(c.Text)
                Case TypeOf c Is TabPage
                    c.Text = TradGlob.TraduciDaMemoria(c.Text)
                Case TypeOf c Is GroupBox
                    c.Text = TradGlob.TraduciDaMemoria(c.Text)
                Case TypeOf c Is ToolStrip
                    TraduciToolStrip(DirectCast(c, ToolStrip))

            End Select

            ' se c ha elementi figli si richiama ricorsivamente per tutti i sotto controlli
            If c.HasChildren Then
                ' si richiama ricorsivamente
                TraduciControlli(c.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Esegue la traduzione automatica degli oggettii delle toolstrip presenti all'interno del Form 
    ''' </summary>
    ''' <param name="toolStrip"></param>
    ''' <remarks></remarks>
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        ' ciclo su tutti gli oggetti della toolStrip
        For Each item As ToolStripItem In toolStrip.Items
            ' verifica il tipo di oggetto della toolstrip
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                ' traduce sia il testo che il tooltip dell'oggetto della toolstrip
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                ' Buttons and labels also get their tooltip translated.
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)

            ElseIf TypeOf item Is ToolStripMenuItem Then
                ' traduce il testo e richiama la routine di traduzione per i su menu
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                TraduciToolStripMenuItems(DirectCast(item, ToolStripMenuItem))

            ElseIf TypeOf item Is ToolStripDropDownButton Then
                ' traduce sia il testo che il tooltip e richiama la routine di traduzione dei sotto menu
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
                ' Items inside the drop-down are translated after the button's own text.
                TraduciToolStripDropDownButton(DirectCast(item, ToolStripDropDownButton))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Esegue la traduzione automatica dei sotto menu dell'oggetto menu delle toolstrips del form 
    ''' </summary>
    ''' <param name="menuItem"></param>
    ''' <remarks></remarks>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        ' ciclo su tutti gli oggetti dei dropdown item del menu
        For Each item As ToolStripItem In menuItem.DropDownItems
            ' traduce sia il testo che il tooltip
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            ' se il menu ha ancora sotto menu viene richiamata ricorsivamente fino ad arrivare in fondo
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(DirectCast(item, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Esegue la traduzione automatica dei sotto bottoni dell'oggetto bottone delle toolstrips del form 
    ''' </summary>
    ''' <param name="dropDownButton"></param>
    ''' <remarks></remarks>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        ' ciclo su tutti gli oggetti dei dropdown item del bottone
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            ' traduce sia il testo che il tooltip
            item.Text = TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            ' se il bottone sta ha ancora sotto elementi viene richiamata ricorsivamente fino ad arrivare in fondo
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(DirectCast(item, ToolStripMenuItem))
            End If
        Next
    End Sub
    #End Region
End Class
