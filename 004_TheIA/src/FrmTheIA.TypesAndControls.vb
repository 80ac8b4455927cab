' Holds the value types that FrmTheIA uses for grouped survey statistics, per-point residuals,
' grouped images and survey points, along with form helpers. The helpers pass menu text through
' TradGlob.TraduciDaMemoria, format numbers with a dot as decimal mark, apply a dark or light
' theme to the tab control and load a custom cursor. It also defines SnapshotViewerForm, a fixed
' dialog that shows a point's bitmap with a caption and saves it as PNG, JPEG or BMP.
' MenuTabControl is an owner-drawn TabControl whose color setters invalidate it, and whose mouse
' handlers keep hoveredIndex current for OnDrawItem to read.
Imports System.Math
Imports Language.Lingue.ModGlobalTranslate
Imports System.IO
Imports ConfigLib
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Header

Partial Public Class FrmTheIA
    Inherits Form

    ''' <summary>
    ''' Per-group statistics of latitude, longitude and height: point count, means, variances,
    ''' pairwise covariances and the residual of each point. Being a Structure, a copy shares the
    ''' same Scarti list reference, and the parameterless default leaves Scarti as Nothing, so only
    ''' New(nome) gives a usable list.
    ''' </summary>
    Private Structure RisultatiGruppo
        Public Nome As String
        Public NumeroPunti As Integer
        Public MediaLatitude As Double
        Public MediaLongitude As Double
        Public MediaHeight As Double
        Public VarianzaLatitude As Double
        Public VarianzaLongitude As Double
        Public VarianzaHeight As Double
        Public CovarianzaLatLon As Double
        Public CovarianzaLatHeight As Double
        Public CovarianzaLonHeight As Double
        Public Scarti As List(Of ScartoSingolo)
        Public Sub New(nome As String)
            Me.Nome = nome
            Me.Scarti = New List(Of ScartoSingolo)()
        End Sub
    End Structure

    ''' <summary>
    ''' One point's residual in latitude, longitude and height, plus their combined magnitude;
    ''' IndiceOriginale ties it back to the point's position in the source data.
    ''' </summary>
    Private Structure ScartoSingolo
        Public IndiceOriginale As Integer
        Public ScartoLatitude As Double
        Public ScartoLongitude As Double
        Public ScartoHeight As Double
        Public Scarto3D As Double

        ''' <summary>
        ''' Scarto3D is computed once here and is not refreshed if the component fields are later
        ''' changed; for example sLat=3, sLon=4, sHeight=0 gives Scarto3D=5.
        ''' </summary>
        Public Sub New(indice As Integer, sLat As Double, sLon As Double, sHeight As Double)
            Me.IndiceOriginale = indice
            Me.ScartoLatitude = sLat
            Me.ScartoLongitude = sLon
            Me.ScartoHeight = sHeight
            ' Calcola lo scarto 3D come la radice della somma dei quadrati
            Me.Scarto3D = Sqrt(sLat * sLat + sLon * sLon + sHeight * sHeight)
        End Sub
    End Structure

    ''' <summary>
    ''' A named, described point that collects several images; as with RisultatiGruppo, only this
    ''' constructor creates the Immagini list.
    ''' </summary>
    Private Structure PuntoRaggruppato
        Public Nome As String
        Public Descrizione As String
        Public Immagini As List(Of InfoImmagine)

        Public Sub New(nome As String, descrizione As String)
            Me.Nome = nome
            Me.Descrizione = descrizione
            Me.Immagini = New List(Of InfoImmagine)()
        End Sub
    End Structure
    ''' <summary>
    ''' Links an image bitmap to its file name and original index; the Bitmap field holds a
    ''' reference to the caller's object.
    ''' </summary>
    Private Structure InfoImmagine
        Public SnapShot As Bitmap
        Public NomeFile As String
        Public IndiceOriginale As Integer
        Public Sub New(snapShot As Bitmap, nomeFile As String, indice As Integer)
            Me.SnapShot = snapShot
            Me.NomeFile = nomeFile
            Me.IndiceOriginale = indice
        End Sub
    End Structure

    ''' <summary>
    ''' A surveyed point: text data, its snapshot and image path, the pixel position within the
    ''' image and the TheiaSDK position result.
    ''' </summary>
    Public Structure PuntoRilievo
        Public Nome As String
        Public Descrizione As String
        Public Codice As String
        Public SnapShot As Bitmap
        Public FileImg As String
        Public PixPos As PointF      ' Posizione dell'immagine
        Public Posizione As TheiaSDK.PositionResult
        Public Sub New(_Nome As String, _Descrizione As String, _Codice As String, _SnapShot As Bitmap, _fullPath As String, _PixPos As PointF, _Posizione As TheiaSDK.PositionResult)
            Nome = _Nome
            Descrizione = _Descrizione
            Codice = _Codice
            SnapShot = _SnapShot
            FileImg = _fullPath
            PixPos = _PixPos
            Posizione = _Posizione
        End Sub
    End Structure
    ''' <summary>
    ''' Image record whose size and byte array start empty (0, 0, Nothing), so they must be filled
    ''' before the image data is used.
    ''' </summary>
    Private Structure ImgRilievo
        Public BByte() As Byte '  Immagine originale in array di byte
        Public FileImg As String '       Percorso e nome dell'immagine originale
        Public NomeImg As String '       Nome dell'immagine originale
        Public ImgWidth As Integer '     Larghezza dell'immagine
        Public ImgHeight As Integer   ' Altezza dell'immagine

        Public Sub New(fullPath As String, fileName As String)
            FileImg = fullPath
            NomeImg = fileName
            ImgWidth = 0
            ImgHeight = 0
            BByte = Nothing
        End Sub
    End Structure

    ''' <summary>
    ''' Walks the menu tree depth first, replacing each item's Text and ToolTipText with
    ''' TradGlob.TraduciDaMemoria's result; items that are not ToolStripMenuItem (separators, text
    ''' boxes) are processed but not descended into.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        For Each subMenuItem As ToolStripItem In menuItem.DropDownItems
            subMenuItem.Text = TradGlob.TraduciDaMemoria(subMenuItem.Text)
            subMenuItem.ToolTipText = TradGlob.TraduciDaMemoria(subMenuItem.ToolTipText)
            ' Se il sottomenù ha ulteriori sottomenu, richiama ricorsivamente la funzione
            If TypeOf subMenuItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(DirectCast(subMenuItem, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same walk, starting from a drop-down button; the button's own Text and ToolTipText are left
    ''' untouched, only its child items are processed.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        For Each subMenuItem As ToolStripItem In dropDownButton.DropDownItems
            subMenuItem.Text = TradGlob.TraduciDaMemoria(subMenuItem.Text)
            subMenuItem.ToolTipText = TradGlob.TraduciDaMemoria(subMenuItem.ToolTipText)
            ' Se il sottomenù ha ulteriori sottomenu, richiama ricorsivamente la funzione
            If TypeOf subMenuItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(DirectCast(subMenuItem, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Formats MyValue with the given pattern, forces dots, then right-pads with spaces to Campo
    ''' characters when Campo is non-zero. Example: 3.14159 with "0.000" under a comma-decimal
    ''' culture gives "3,142", then "3.142", and with Campo=8 it becomes "3.142   ".
    ''' </summary>
    Private Function MyOutFormat(ByVal MyValue As Object, ByVal MyDecimal As String, Optional ByVal Campo As Integer = 0) As String
        Dim StrConv As String
        ' Uso gli invarianti per evitare la conversione delle virgole
        StrConv = Format(MyValue, MyDecimal)
        ' Every comma in the formatted text is replaced, so the output uses a dot whatever the
        ' current culture.
        StrConv = StrConv.Replace(",", ".")
        If Campo = 0 Then Return StrConv
        ' Only shorter strings are padded; a string already at or beyond Campo is returned whole,
        ' never truncated.
        If StrConv.Length < Campo Then StrConv = StrConv + Space(Campo - StrConv.Length)
        Return StrConv
    End Function

    ''' <summary>
    ''' The selected-tab and hover colors come from settings whatever the theme; then TemiGraf picks
    ''' the rest. Any value other than 0 or 1 leaves the control's own defaults, and a non-numeric
    ''' setting makes CInt throw. Each property setter invalidates MenuTabTheIA, so the tabs repaint
    ''' with the new colors.
    ''' </summary>
    Private Sub ImpostaInterfaccia()

        MenuTabTheIA.SelectedTabBackColor = ConfigManager.GetSettingColor("ClrTema", "67, 151, 29")
        MenuTabTheIA.HoverBorderColor = ConfigManager.GetSettingColor("ClrTemaScuro", "49, 111, 21")

        ' I settings come default sono in modalità Scura
        Select Case CInt(ConfigManager.GetSetting("TemiGraf", "0"))
            ' Dark theme: the strip background and the unselected tabs use the same ClrScuro
            ' color, so unselected tabs blend into the background.
            Case 0 ' Scuro
                MenuTabTheIA.TabBackColor = ConfigManager.GetSettingColor("ClrScuro", "24, 25, 28")
                MenuTabTheIA.UnselectedTabBackColor = ConfigManager.GetSettingColor("ClrScuro", "24, 25, 28")
                MenuTabTheIA.BorderColor = Color.FromArgb(34, 35, 38)
                MenuTabTheIA.SelectedFontColor = Color.White
                MenuTabTheIA.UnselectedFontColor = Color.White
            Case 1 ' Chiaro
                MenuTabTheIA.TabBackColor = ConfigManager.GetSettingColor("ClrSfondoWin", "215, 218, 221")
                MenuTabTheIA.UnselectedTabBackColor = ConfigManager.GetSettingColor("ClrSfondoWin", "215, 218, 221")
                MenuTabTheIA.BorderColor = Color.FromArgb(220, 220, 220)
                MenuTabTheIA.SelectedFontColor = Color.Black
                MenuTabTheIA.UnselectedFontColor = Color.Black
        End Select

    End Sub

    ''' <summary>
    ''' Builds CursorTrash from cursors\trash.png under the startup folder, with its hotspot at (12,
    ''' 12); the bitmap is disposed as soon as CreateCursorFromBitmap returns.
    ''' </summary>
    Private Sub ImpostaCursorePersonalizzato()

        ' Any failure (missing file, bad image, cursor creation error) falls back to the standard
        ' Cursors.No, so CursorTrash is always assigned.
        Try
            ' Carica immagine per il cursore Trash
            Dim trashImagePath As String = Path.Combine(Application.StartupPath, "cursors", "trash.png")
            Using trashBitmap As New Bitmap(trashImagePath)
                CursorTrash = CursorHelper.CreateCursorFromBitmap(trashBitmap, New Point(12, 12))
            End Using

        Catch ex As Exception
            ' Fallback per cursori standard di Windows
            CursorTrash = Cursors.No
        End Try

    End Sub

End Class

' Classe per gestire il visualizzatore degli snapshot
Public Class SnapshotViewerForm
    Inherits Form

    ''' <summary>
    ''' WithEvents is needed for the Handles clause on btnChiudi_Click.
    ''' </summary>
    Private WithEvents btnChiudi As Button
    Private WithEvents picSnapshot As PictureBox
    Private lblInfo As Label
    ''' <summary>
    ''' Language code read from settings (default "ITA") and passed to TradGlob.Traduci for status
    ''' and error messages.
    ''' </summary>
    Private StriLingua As String

    ''' <summary>
    ''' InitializeComponent runs before StriLingua is set, which is why its texts use
    ''' TraduciDaMemoria rather than Traduci with StriLingua.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        StriLingua = ConfigManager.GetSetting("Language", "ITA")
    End Sub

    Private Sub InitializeComponent()

        Me.Text = TradGlob.TraduciDaMemoria("Visualizzatore Snapshot")
        Me.Size = New Size(460, 520)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowIcon = False
        Me.BackColor = Color.WhiteSmoke

        ' PictureBox per l'immagine
        Me.picSnapshot = New PictureBox()
        Me.picSnapshot.Size = New Size(400, 400)
        Me.picSnapshot.Location = New Point(25, 30)
        Me.picSnapshot.SizeMode = PictureBoxSizeMode.Zoom
        Me.picSnapshot.BorderStyle = BorderStyle.Fixed3D
        Me.picSnapshot.BackColor = Color.White
        Me.Controls.Add(Me.picSnapshot)

        ' Label informazioni
        Me.lblInfo = New Label()
        Me.lblInfo.Location = New Point(25, 5)
        Me.lblInfo.Size = New Size(400, 20)
        Me.lblInfo.Font = New Font("Arial", 9, FontStyle.Bold)
        Me.lblInfo.TextAlign = ContentAlignment.MiddleLeft
        Me.lblInfo.Text = TradGlob.TraduciDaMemoria("Snapshot del punto rilevato")
        Me.Controls.Add(Me.lblInfo)

        ' Pulsante Chiudi
        Me.btnChiudi = New Button()
        Me.btnChiudi.Text = TradGlob.TraduciDaMemoria("Chiudi")
        Me.btnChiudi.Size = New Size(80, 30)
        Me.btnChiudi.Location = New Point(345, 440)
        Me.btnChiudi.DialogResult = DialogResult.OK
        Me.Controls.Add(Me.btnChiudi)

        ' Pulsante per salvare l'immagine
        Dim btnSalva As New Button()
        btnSalva.Text = TradGlob.TraduciDaMemoria("Salva")
        btnSalva.Size = New Size(80, 30)
        btnSalva.Location = New Point(255, 440)
        AddHandler btnSalva.Click, AddressOf BtnSalva_Click
        Me.Controls.Add(btnSalva)

        ' Accetta Enter e Escape
        Me.AcceptButton = Me.btnChiudi
        Me.CancelButton = Me.btnChiudi

    End Sub

    ' Metodo per mostrare uno snapshot
    Public Sub MostraSnapshot(snapshot As Bitmap, nome As String, descrizione As String, Optional codice As String = "")
        ' Builds the caption as "📍 nome", appending " - descrizione" and " | Cod: codice" only
        ' when those are non-empty. A Nothing snapshot clears the picture and shows a "not
        ' available" message instead.
        Try

            If snapshot IsNot Nothing Then

                ' Carica l'immagine
                Me.picSnapshot.Image = snapshot

                ' Aggiorna le informazioni
                Me.lblInfo.Text = $"📍 {nome}"

                ' Example: nome "P1", empty descrizione and codice "A7" give "📍 P1 | Cod: A7".
                If Not String.IsNullOrEmpty(descrizione) Then
                    Me.lblInfo.Text += $" - {descrizione}"
                End If

                If Not String.IsNullOrEmpty(codice) Then
                    Me.lblInfo.Text += $" | Cod: {codice}"
                End If
            Else

                Me.picSnapshot.Image = Nothing
                Me.lblInfo.Text = TradGlob.Traduci("Snapshot non disponibile", StriLingua, "TabMsg")

            End If

        Catch ex As Exception

            Me.lblInfo.Text = TradGlob.Traduci("Errore nel caricamento dello snapshot", StriLingua, "TabMsg")
            Me.picSnapshot.Image = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' The button's DialogResult already closes the form when shown modally; Close also covers a
    ''' form opened with Show.
    ''' </summary>
    Private Sub btnChiudi_Click(sender As Object, e As EventArgs) Handles btnChiudi.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Wired by AddHandler in InitializeComponent and does nothing when no image is loaded. The
    ''' suggested file name comes from the caption: the pin prefix is removed and spaces and invalid
    ''' file-name characters become underscores, so "📍 P1 - Muro" suggests "Snapshot_P1_-_Muro".
    ''' </summary>
    Private Sub BtnSalva_Click(sender As Object, e As EventArgs)
        If Me.picSnapshot.Image IsNot Nothing Then
            Try

                Using saveDialog As New SaveFileDialog()
                saveDialog.Filter = "PNG Format|*.png|JPEG Format|*.jpg|BMP Format|*.bmp"
                saveDialog.Title = "Salva Snapshot"
                Dim nomeSnapshot As String = Me.lblInfo.Text.Replace("📍 ", "").Replace(" ", "_")
                For Each carattere As Char In Path.GetInvalidFileNameChars()
                    nomeSnapshot = nomeSnapshot.Replace(carattere, "_"c)
                Next
                saveDialog.FileName = $"Snapshot_{nomeSnapshot}"

                If saveDialog.ShowDialog() = DialogResult.OK Then
                    Dim imageFormat As Imaging.ImageFormat
                    ' The format follows the extension in the chosen file name, not the selected
                    ' filter; any extension other than .png, .jpg or .jpeg is written as BMP under
                    ' the name given.
                    Dim extension As String = Path.GetExtension(saveDialog.FileName).ToLower()

                    Select Case extension
                        Case ".png"
                            imageFormat = Imaging.ImageFormat.Png
                        Case ".jpg", ".jpeg"
                            imageFormat = Imaging.ImageFormat.Jpeg
                        Case Else
                            imageFormat = Imaging.ImageFormat.Bmp
                    End Select

                    Me.picSnapshot.Image.Save(saveDialog.FileName, imageFormat)
                End If
                End Using

            Catch ex As Exception

                ' Save or dialog errors are reported in a message box instead of propagating.
                MessageBox.Show(TradGlob.Traduci("Errore inaspettato : ", StriLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try

        End If

    End Sub

End Class

''' <summary>
''' TabControl that paints its own fixed-size tabs with configurable colors and a hover highlight;
''' hoveredIndex links the mouse handlers to OnDrawItem.
''' </summary>
Public Class MenuTabControl
    Inherits TabControl

    ''' <summary>
    ''' Index of the tab under the pointer, -1 when none.
    ''' </summary>
    Private hoveredIndex As Integer = -1

    ''' <summary>
    ''' Defaults match the dark-theme fallback colors that ImpostaInterfaccia reads from settings.
    ''' </summary>
    Private _backColor As Color = Color.FromArgb(24, 25, 28)
    Private _selectedBackColor As Color = Color.FromArgb(67, 151, 29)
    Private _unselectedBackColor As Color = Color.FromArgb(24, 25, 28)
    Private _borderColor As Color = Color.FromArgb(34, 35, 38)
    Private _hoverBorderColor As Color = Color.FromArgb(49, 111, 21)
    Private _selectedFontColor As Color = Color.White
    Private _unselectedFontColor As Color = Color.White

    ' Proprietà per il colore di sfondo
    Public Property TabBackColor As Color
        Get
            Return _backColor
        End Get
        Set(value As Color)
            _backColor = value
            ' Invalidating makes the new color appear on the next paint without extra calls from
            ' the caller.
            Me.Invalidate() ' Forza il ridisegno dei tab
        End Set
    End Property

    ' Proprietà per il colore di sfondo della tab selezionata
    Public Property SelectedTabBackColor As Color
        Get
            Return _selectedBackColor
        End Get
        Set(value As Color)
            _selectedBackColor = value
            Me.Invalidate()
        End Set
    End Property

    ' Proprietà per il colore di sfondo della tab non selezionata
    Public Property UnselectedTabBackColor As Color
        Get
            Return _unselectedBackColor
        End Get
        Set(value As Color)
            _unselectedBackColor = value
            Me.Invalidate()
        End Set
    End Property

    ' Proprietà per il colore del bordo
    Public Property BorderColor As Color
        Get
            Return _borderColor
        End Get
        Set(value As Color)
            _borderColor = value
            Me.Invalidate()
        End Set
    End Property

    ' Proprietà per il colore del bordo in hover
    Public Property HoverBorderColor As Color
        Get
            Return _hoverBorderColor
        End Get
        Set(value As Color)
            _hoverBorderColor = value
            Me.Invalidate()
        End Set
    End Property

    ' Proprietà per il colore del font della tab selezionata
    Public Property SelectedFontColor As Color
        Get
            Return _selectedFontColor
        End Get
        Set(value As Color)
            _selectedFontColor = value
            Me.Invalidate()
        End Set
    End Property

    ' Proprietà per il colore del font della tab non selezionata
    Public Property UnselectedFontColor As Color
        Get
            Return _unselectedFontColor
        End Get
        Set(value As Color)
            _unselectedFontColor = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' OwnerDrawFixed makes the control call OnDrawItem for tab drawing; Fixed size mode gives
    ''' every tab the same width.
    ''' </summary>
    Public Sub New()
        Me.DrawMode = TabDrawMode.OwnerDrawFixed
        Me.SizeMode = TabSizeMode.Fixed
        AddHandler Me.MouseMove, AddressOf TabControl_MouseMove
        AddHandler Me.MouseLeave, AddressOf TabControl_MouseLeave
    End Sub

    ' Sfondo dietro le tabs
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        ' The base paint runs first, then the whole client area is filled with _backColor.
        MyBase.OnPaint(e)
        Using backgroundBrush As New SolidBrush(_backColor)
            e.Graphics.FillRectangle(backgroundBrush, Me.ClientRectangle)
        End Using
    End Sub

    ''' <summary>
    ''' Ignores e.Index and redraws the whole strip on each call: the client area first, then every
    ''' tab with its fill, border and centered text.
    ''' </summary>
    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        ' Richiamo lo StringFormat
        Dim g As Graphics = e.Graphics
        Dim rect As Rectangle = Me.ClientRectangle
        Dim sf As New StringFormat()
        sf.LineAlignment = StringAlignment.Center
        sf.Alignment = StringAlignment.Center
        ' Riempio lo sfondo SOLO del control
        Dim backBrush As New SolidBrush(_backColor)
        g.FillRectangle(backBrush, rect)
        ' Uso i pennelli per colorare le tabs
        Dim selectedBrush As New SolidBrush(_selectedBackColor)
        Dim unselectedBrush As New SolidBrush(_unselectedBackColor)
        Dim borderPen As New Pen(_borderColor)
        Dim hoverBorderPen As New Pen(_hoverBorderColor)
        ' Colore le tabs
        For i As Integer = 0 To TabPages.Count - 1
            Dim tabRec As Rectangle = GetTabRect(i)
            ' Rectangle widens implicitly to RectangleF, which the DrawString overload with
            ' StringFormat needs.
            Dim tabRecF As RectangleF = GetTabRect(i)
            ' Se la tab è selezionata o ho colore sf
            Dim fontBrush, fontBrushSf As SolidBrush
            If Me.SelectedIndex = i Then
                ' Se la Tab è selezionata
                g.FillRectangle(selectedBrush, tabRec)
                fontBrush = New SolidBrush(_selectedFontColor) ' Pennello tab Stringa
                ' Both branches use the hover color for the hover brush, so a hovered tab's text
                ' is drawn in _hoverBorderColor whether it is selected or not.
                fontBrushSf = New SolidBrush(_hoverBorderColor) ' Pennello tab Sfondo
            Else
                ' Se la Tab non è selezionata
                g.FillRectangle(unselectedBrush, tabRec)
                fontBrush = New SolidBrush(_unselectedFontColor) ' Pennello tab Stringa
                fontBrushSf = New SolidBrush(_hoverBorderColor) ' Pennello tab Sfondo
            End If
            ' Se ho il puntatore sopra disegno la tab Rollover altrimenti normale
            If i = hoveredIndex Then
                ' Se il puntatore è sopra la Tab
                g.DrawRectangle(hoverBorderPen, tabRec.X, tabRec.Y, tabRec.Width, tabRec.Height)
                ' The hovered tab gets the hover-colored border and text; the others use the
                ' normal border and their selection's font color.
                g.DrawString(TabPages(i).Text, e.Font, fontBrushSf, tabRecF, sf)
            Else
                g.DrawRectangle(borderPen, tabRec.X, tabRec.Y, tabRec.Width, tabRec.Height)
                g.DrawString(TabPages(i).Text, e.Font, fontBrush, tabRecF, sf)
            End If
            ' Libero le risorse per migliorare le prestazioni
            fontBrush.Dispose()
            fontBrushSf.Dispose()
        Next i
        ' Libero le risorse per migliorare le prestazioni
        backBrush.Dispose()
        selectedBrush.Dispose()
        unselectedBrush.Dispose()
        borderPen.Dispose()
        hoverBorderPen.Dispose()
        sf.Dispose()
    End Sub

    ' Imposta le tabs come Hover
    Private Sub TabControl_MouseMove(sender As Object, e As MouseEventArgs)
        ' Finds the tab under the pointer and repaints only when the hovered index changes, so
        ' plain movement within one tab costs nothing.
        Dim i As Integer
        For i = 0 To TabPages.Count - 1
            Dim r As Rectangle = Me.GetTabRect(i)
            If r.Contains(e.Location) Then
                If Not (hoveredIndex = i) Then
                    Dim previousIndex As Integer = hoveredIndex
                    hoveredIndex = i
                    ' Redraw only if the index hasn't been selected
                    If Math.Abs(i - Me.SelectedIndex) > 1 Then
                        Me.Invalidate()
                    Else
                        If previousIndex <> -1 Then
                            InvalidateTab(previousIndex)
                        End If
                        InvalidateTab(hoveredIndex)
                    End If
                End If
                Exit For
            End If
        Next
        ' i reaches TabPages.Count only when the loop ends without Exit For, meaning the pointer
        ' is over no tab; the old hover is then cleared and its tab repainted.
        If i >= TabPages.Count AndAlso hoveredIndex <> -1 Then
            Dim previousIndex As Integer = hoveredIndex
            hoveredIndex = -1
            InvalidateTab(previousIndex)
        End If
    End Sub

    ' Rimuove la sottolineatura delle tabs
    Private Sub TabControl_MouseLeave(sender As Object, e As EventArgs)
        ' Leaving the control clears any hover and repaints the whole control.
        If hoveredIndex <> -1 Then
            hoveredIndex = -1
            Me.Invalidate()
        End If
    End Sub

    ' Invalid Tab
    Private Sub InvalidateTab(tabIndex As Integer)
        ' Repaints just the rectangle of the given tab.
        Dim r As Rectangle = Me.GetTabRect(tabIndex)
        Me.Invalidate(r)
    End Sub

End Class
