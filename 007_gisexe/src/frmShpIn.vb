Imports MapWinGIS
Public Class frmShpIn
    ''' <summary>
    ''' This is -1 when the user leaves with Chiudi and 0 after a cancelled or failed import.
    ''' Otherwise it is the count of entities stored from index 1.
    ''' </summary>
    Public Property NumEnt As Int32 ' Variabile che conterra' il numero di entita importati dal file shape
    Public NumPoint As Int32 ' Variabile che conterra' il numero di punti importati dal file shape
    Public TypeEnt() As Int16 ' Array che conterra' il tipo delle entita importate ; 1 = polyline ; 2 = polygon ; 5 = point
    Public NumPointsEnt() As Int32 ' Array che conterra' il numero dei vertici che compongono le entita'
    Public ArrayPointX() As Double ' Array che conterra' la coordinata X di ogni vertice di un entita'
    Public ArrayPointY() As Double ' Array che conterra' la coordinata Y di ogni vertice di un entita'
    Public ArrayPointZ() As Double ' Array che conterra' la coordinata Z di ogni vertice di un entita'
    Public ArrayLayer() As Int32 ' Array che indichera' il numero del layer originario di ogni entita (serve per assegnare il nome del layer originario)
    Public NomeLayer() As String
    ''' <summary>
    ''' Slot 0 is unused. Layer n of the map and row n - 1 of ListLayer use HandleLayers(n).
    ''' </summary>
    Private HandleLayers() As Int32 ' Array che conterra' l'handle di tutti i layer contenuti nel file shape importato
    Private AnnullaImp As Boolean ' Flag che indica che l'utente ha richiesto l'interruzione del processo di importazione
    Private NumShp As Int16 ' Variabile che indica quanti file shape sono attualmente aperti nella mappa
    Private LoadLayer As Boolean ' Flag che permette di separare gli eventi provocati dalle singole azioni per passaggio eseguito vado a caricare i layer nella lista
    Private Sub ApriFileShape()
        ' Subroutine che si occupa di aprire il file shape contenente di dati da importare
        Dim filename As String
        Dim filter As String = "Shape Files (*.shp)|*.shp"

        ' Opening again first offers to unload every layer, since the new files replace the
        ' current set. Declining leaves the map untouched.
        If NumShp > 0 Then
            If MessageBox.Show("Scaricare il file shape in memoria?", "Nuova immagine", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Map.RemoveAllLayers()
                ListLayer.Items.Clear()
                NumShp = 0
                HandleLayers = Nothing
                Map.SendMouseMove = False
                LblFile.Text = ""
                LblCoord.Text = ""
            Else
                Exit Sub
            End If
        End If

        Using shapeFileOpener As New OpenFileDialog
            ' It is a multi-file dialog so gather all the file names into an array in case multiple values are chosen
            shapeFileOpener.Filter = filter
            shapeFileOpener.FileName = ""
            shapeFileOpener.FilterIndex = 15
            shapeFileOpener.Multiselect = True

            If shapeFileOpener.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim shapefile() As Shapefile
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                Try
                    ' NumShp is always 0 here, because an earlier load is either discarded above
                    ' or the sub has exited. So the files the map adds fill slots 1..NumShp, slot 0
                    ' stays unused, and the arrays are trimmed to NumShp after the loop.
                    ReDim Preserve HandleLayers(shapeFileOpener.FileNames.Count)
                    ReDim shapefile(shapeFileOpener.FileNames.Count)

                    For curIndex As Int16 = 0 To shapeFileOpener.FileNames.Count - 1

                        filename = shapeFileOpener.FileNames(curIndex)
                        NumShp += 1
                        shapefile(NumShp) = New MapWinGIS.Shapefile
                        shapefile(NumShp).Open(filename)
                        ' AddLayer returns -1 when the shapefile cannot be added to the map.
                        HandleLayers(NumShp) = Map.AddLayer(shapefile(NumShp), True)

                        If HandleLayers(NumShp) = -1 Then
                            MessageBox.Show("Errore nel caricamento del file. File corrotto o formato non riconosciuto", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            NumShp -= 1

                            LblFile.Text = ""
                            LblCoord.Text = ""
                            Map.SendMouseMove = False
                        Else
                            LblFile.Text = filename
                            Map.SendMouseMove = True
                        End If

                    Next
                    ReDim Preserve HandleLayers(NumShp)
                    ReDim Preserve shapefile(NumShp)

                Catch ex As Exception
                    MessageBox.Show("Errore nel caricamento del file. File corrotto o formato non riconosciuto", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    LblFile.Text = ""
                    LblCoord.Text = ""
                    Map.RemoveAllLayers()
                    Map.SendMouseMove = False
                    HandleLayers = Nothing
                    NumShp = 0
                End Try

            End If

            CostruisciLayer()

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Using
    End Sub

    Private Sub ImportaFileShape()
        ' Subroutine che si occupa di importare le entita' dal file shape caricato.
        Dim v, l As Int32
        Dim i As Int16
        Dim np As Int32
        Dim a, b, u, z As Double
        Dim scala As Single
        Dim shap As Shape
        Dim py, pz As Int32
        Dim Arr, NumEntMem As Int32

        If NumShp = 0 Then
            MessageBox.Show("Il file selezionato non contiene entità valide", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        NumEntMem = 0
        For i = 1 To NumShp
            ' The shapes of all layers; the sum only serves as the zero test below.
            NumEntMem += Map.Shapefile(HandleLayers(i)).NumShapes
        Next

        If NumEntMem = 0 Then
            MessageBox.Show("Il file selezionato non contiene entità valide", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        BtnOpen.Enabled = False
        BtnExit.Enabled = False
        BtnImpShp.Enabled = False
        BtnZoomP.Enabled = False
        BtnZoomMeno.Enabled = False
        BtnZoomLimiti.Enabled = False
        BtnMisura.Enabled = False
        ListMapp.Enabled = False

        BtnPan.Enabled = False
        AnnullaImp = False
        ' The cursor mode is cleared so clicks on the map do nothing during the import. Cancel and
        ' error restore zoom-in mode.
        Map.CursorMode = MapWinGIS.tkCursorMode.cmNone

        ' ListUnit is a drop-down list holding only these five names, so scala is always set.
        ' Coordinates are multiplied by it, so 1234.5 with Kilometri becomes 1234500.
        Select Case ListUnit.Text
            Case "Millimetri"
                scala = 0.001
            Case "Centimetri"
                scala = 0.01
            Case "Metri"
                scala = 1
            Case "Ettometri"
                scala = 100
            Case "Kilometri"
                scala = 1000
        End Select

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ProgBar.Minimum = 0
        ProgBar.Maximum = 101
        ProgBar.Value = 0
        ProgBar.Visible = True
        LblPerc.Visible = True
        BtnStop.Visible = True
        ' Pixel (0, Height) is the bottom-left corner and (Width, 0) the top-right, so a..u is the
        ' visible X range and b..z the visible Y range in map units. Entities are filtered against
        ' this window.
        Map.PixelToProj(0, Map.Height, a, b)
        Map.PixelToProj(Map.Width, 0, u, z)

        Try
            Arr = 500

            ReDim NumPointsEnt(Arr)
            ReDim TypeEnt(Arr)
            ReDim ArrayLayer(Arr)

            ReDim NomeLayer(NumShp)

            For i = 1 To NumShp
                NomeLayer(i) = Map.LayerName(HandleLayers(i))
                ' Spaces, pipes and dots become underscores, so "Strade.shp" yields "Strade_shp".
                NomeLayer(i) = NomeLayer(i).Replace(" ", "_").Replace("|", "_").Replace(".", "_")
            Next

            For i = 1 To NumShp
                ' Only layers left visible through the checkboxes are imported.
                If Map.LayerVisible(HandleLayers(i)) Then
                    Map.Shapefile(HandleLayers(i)).FastMode = True
                    NumEntMem = Map.Shapefile(HandleLayers(i)).NumShapes - 1
                    For v = 0 To NumEntMem

                        ' Maximum is 101 while this value stays below 100 (v = 49 of 100 shapes
                        ' gives 49.00 %), so it never exceeds the bar range. Progress restarts
                        ' from zero for each layer.
                        ProgBar.Value = v / (NumEntMem + 1) * 100
                        LblPerc.Text = Format(v / (NumEntMem + 1) * 100, "0.00") + " %"
                        LblPerc.Refresh()
                        ' DoEvents is what lets a BtnStop click set AnnullaImp while this loop
                        ' runs. The buttons disabled above keep that pumping from starting another
                        ' open or import.
                        System.Windows.Forms.Application.DoEvents()

                        ' Stop only asks for confirmation. On Yes, the controls are restored and
                        ' the results are cleared to zero entities. On No, the import carries on
                        ' with the same shape.
                        If AnnullaImp Then
                            If MessageBox.Show("Annullare l'importazione del file?", "Importa Shape", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                                BtnOpen.Enabled = True
                                BtnExit.Enabled = True
                                BtnImpShp.Enabled = True
                                BtnZoomP.Enabled = True
                                BtnZoomMeno.Enabled = True
                                BtnZoomLimiti.Enabled = True
                                BtnPan.Enabled = True
                                BtnMisura.Enabled = True
                                ListMapp.Enabled = True
                                AnnullaImp = False
                                ProgBar.Value = 0
                                ProgBar.Visible = False
                                LblPerc.Visible = False
                                LblPerc.Text = "0.00 %"
                                BtnStop.Visible = False
                                Map.CursorMode = MapWinGIS.tkCursorMode.cmZoomIn

                                TypeEnt = Nothing
                                NumPointsEnt = Nothing
                                ArrayPointX = Nothing
                                ArrayPointY = Nothing
                                ArrayLayer = Nothing
                                NomeLayer = Nothing
                                NumEnt = 0
                                NumPoint = 0

                                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                                Exit Sub
                            Else
                                AnnullaImp = False
                            End If
                        End If

                        If Map.Shapefile(HandleLayers(i)).Shape(v).ShapeType = ShpfileType.SHP_POLYGON Or _
                                Map.Shapefile(HandleLayers(i)).Shape(v).ShapeType = ShpfileType.SHP_POLYLINE Or _
                                Map.Shapefile(HandleLayers(i)).Shape(v).ShapeType = ShpfileType.SHP_POLYGONZ Or _
                                Map.Shapefile(HandleLayers(i)).Shape(v).ShapeType = ShpfileType.SHP_POLYLINEZ Then

                            shap = Map.Shapefile(HandleLayers(i)).Shape(v)
                            If shap.numPoints > 1 Then
                                ' A shape is taken whole when its center falls inside the visible
                                ' window, even if part of it lies outside. A shape whose center
                                ' lies outside is skipped even when it crosses the window.
                                If shap.Center.x >= a And shap.Center.x <= u And _
                                    shap.Center.y >= b And shap.Center.y <= z Then

                                    pz = 0
                                    For np = 0 To shap.NumParts - 1
                                        py = shap.EndOfPart(np)
                                        ' EndOfPart gives the index of the part's last point and
                                        ' pz its first, so the vertex count is py - pz + 1 (pz =
                                        ' 4, py = 9 gives 6). Only parts with three or more
                                        ' vertices become entities.
                                        If py <> -1 And py - pz > 1 Then
                                            NumEnt += 1
                                            ' The entity arrays grow in steps of 500 slots and are
                                            ' trimmed to NumEnt once every layer is done. Slot 0
                                            ' is never written.
                                            If NumEnt > Arr Then
                                                Arr += 500
                                                ReDim Preserve NumPointsEnt(Arr)
                                                ReDim Preserve TypeEnt(Arr)
                                                ReDim Preserve ArrayLayer(Arr)
                                            End If
                                            NumPointsEnt(NumEnt) = py - pz + 1

                                            If Map.Shapefile(HandleLayers(i)).Shape(v).ShapeType = ShpfileType.SHP_POLYLINE _
                                                    Or Map.Shapefile(HandleLayers(i)).Shape(v).ShapeType = ShpfileType.SHP_POLYLINEZ Then
                                                TypeEnt(NumEnt) = 1
                                            ElseIf Map.Shapefile(HandleLayers(i)).Shape(v).ShapeType = ShpfileType.SHP_POLYGON _
                                                    Or Map.Shapefile(HandleLayers(i)).Shape(v).ShapeType = ShpfileType.SHP_POLYGONZ Then
                                                TypeEnt(NumEnt) = 2
                                            End If
                                            ' The stored value is the layer's 1-based position,
                                            ' which is also the index into NomeLayer.
                                            ArrayLayer(NumEnt) = i

                                            ' The point arrays are 1-based like the entity arrays.
                                            ' Entity k owns the next NumPointsEnt(k) slots after
                                            ' those of entities 1..k-1, so entities of 3 and 1
                                            ' vertices fill slots 1-3 and 4.
                                            ReDim Preserve ArrayPointX(NumPoint + (py - pz + 1))
                                            ReDim Preserve ArrayPointY(NumPoint + (py - pz + 1))
                                            ReDim Preserve ArrayPointZ(NumPoint + (py - pz + 1))

                                            For l = pz To py
                                                NumPoint += 1
                                                ArrayPointX(NumPoint) = shap.Point(l).x * scala
                                                ArrayPointY(NumPoint) = shap.Point(l).y * scala
                                                ArrayPointZ(NumPoint) = shap.Point(l).Z * scala
                                            Next
                                        End If
                                        ' The next part starts after this one, also when this one is skipped.
                                        pz = py + 1
                                    Next
                                End If
                            End If
                        ElseIf Map.Shapefile(HandleLayers(i)).Shape(v).ShapeType = ShpfileType.SHP_POINT Or _
                                Map.Shapefile(HandleLayers(i)).Shape(v).ShapeType = ShpfileType.SHP_POINTZ Then

                            shap = Map.Shapefile(HandleLayers(i)).Shape(v)
                            If shap.Center.x >= a And shap.Center.x <= u And _
                                shap.Center.y >= b And shap.Center.y <= z Then
                                NumEnt += 1
                                If NumEnt > Arr Then
                                    Arr += 500
                                    ReDim Preserve NumPointsEnt(Arr)
                                    ReDim Preserve TypeEnt(Arr)
                                    ReDim Preserve ArrayLayer(Arr)
                                End If
                                NumPointsEnt(NumEnt) = 1
                                TypeEnt(NumEnt) = 5
                                ArrayLayer(NumEnt) = i

                                ReDim Preserve ArrayPointX(NumPoint + 1)
                                ReDim Preserve ArrayPointY(NumPoint + 1)
                                ReDim Preserve ArrayPointZ(NumPoint + 1)
                                NumPoint += 1
                                ArrayPointX(NumPoint) = shap.Point(0).x * scala
                                ArrayPointY(NumPoint) = shap.Point(0).y * scala
                                ArrayPointZ(NumPoint) = shap.Point(0).Z * scala
                            End If
                        End If
                    Next
                    Map.Shapefile(HandleLayers(i)).FastMode = False
                End If
            Next
            ReDim Preserve NumPointsEnt(NumEnt)
            ReDim Preserve TypeEnt(NumEnt)
            ReDim Preserve ArrayLayer(NumEnt)

        Catch ex As Exception
            MessageBox.Show("Errore inaspettato nell'importazione del file shape" _
                            + vbNewLine + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            TypeEnt = Nothing
            NumPointsEnt = Nothing
            ArrayPointX = Nothing
            ArrayPointY = Nothing
            ArrayLayer = Nothing
            NomeLayer = Nothing
            NumEnt = 0
            NumPoint = 0
            BtnOpen.Enabled = True
            BtnExit.Enabled = True
            BtnImpShp.Enabled = True
            BtnZoomP.Enabled = True
            BtnZoomMeno.Enabled = True
            BtnZoomLimiti.Enabled = True
            BtnPan.Enabled = True
            BtnMisura.Enabled = True
            ListMapp.Enabled = True
            AnnullaImp = False
            ProgBar.Value = 0
            ProgBar.Visible = False
            LblPerc.Visible = False
            LblPerc.Text = "0.00 %"
            BtnStop.Visible = False
            Map.CursorMode = MapWinGIS.tkCursorMode.cmZoomIn
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub
        End Try
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ' On success the form closes with the public arrays filled for the caller.
        Close()

    End Sub

    Private Sub CostruisciLayer()
        ' Costruisco i layer della lista in base a quelli effettivamente caricati sulla mappa

        Dim i As Int16 ' Indice del contatore
        Dim DispName As String ' Nome del layer
        Dim Selectable As Boolean ' Variabile binaria (vero/falso) che indica se il layer corrente è visibile o meno
        Dim DispColor As Drawing.Color ' Colore del layer

        ' An upper bound above 0 means at least one layer has been loaded, since slot 0 is never
        ' used.
        If HandleLayers IsNot Nothing AndAlso HandleLayers.GetUpperBound(0) > 0 Then

            ' Setting Checked on each new item raises ItemChecked. This flag keeps that handler
            ' from writing visibility back to the map while the list is built.
            LoadLayer = True ' Setto a true, cosicche', finche sono nella procedura Costruisci  layer, nessun evento possa esser lanciato
            ListLayer.Items.Clear() ' Svuoto la lista dei layer
            ListLayer.Columns.Clear()
            ListLayer.View = System.Windows.Forms.View.Details
            ListLayer.FullRowSelect = True
            ListLayer.GridLines = True
            ListLayer.MultiSelect = False
            ListLayer.CheckBoxes = True

            ListLayer.Columns.Add("Nome", 150, System.Windows.Forms.HorizontalAlignment.Left)
            ListLayer.Columns.Add("Colore", 45, System.Windows.Forms.HorizontalAlignment.Left)


            ListLayer.SuspendLayout() ' Sospendo il layout durante la costruzione della lista dei layer
            For i = 1 To NumShp ' Ripeto questa procedura fino a quando tutti i layer presenti sulla mappa non sono inseriti nella lista
                Map.Shapefile(HandleLayers(i)).FastMode = True ' Imposto il pannello in modalita' fastmode per velocizzare l'elaborazione
                DispName = Map.LayerName(HandleLayers(i)) ' Leggo il nome del layer corrente
                Selectable = Map.LayerVisible(HandleLayers(i)) ' Leggo se il layer e' visibile o meno
                DispColor = Map.ShapeLayerLineColor(HandleLayers(i)) ' Leggo il colore delle linee che costituiscono il layer

                ListLayer.Items.Add(DispName) ' Aggiungo il nome del layer corrente nella lista dei layer
                ListLayer.Items(i - 1).Checked = Selectable ' Setto il layer come visibile o meno, come è nella mappa
                ListLayer.Items(i - 1).SubItems.Add("█")
                ListLayer.Items(i - 1).SubItems(1).ForeColor = DispColor

                Map.Shapefile(HandleLayers(i)).FastMode = False ' Ripristino la modalita' fastmode
            Next
            ListLayer.ResumeLayout() ' Riprendo il layout della lista dei layer
            LoadLayer = False
        End If

    End Sub

    Private Sub frmShpIn_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        My.Settings.ShpFormSize = Me.Size
        My.Settings.ShpFormState = Me.WindowState
        My.Settings.Save()
        ' All layers are dropped on close.
        Map.RemoveAllLayers()
    End Sub

    Private Sub frmShpIn_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        NumShp = 0
        ReDim HandleLayers(0)
        ListUnit.Items.Add("Millimetri")
        ListUnit.Items.Add("Centimetri")
        ListUnit.Items.Add("Metri")
        ListUnit.Items.Add("Ettometri")
        ListUnit.Items.Add("Kilometri")
        ' Index 2 is Metri, so coordinates are imported unscaled by default.
        ListUnit.SelectedIndex = 2

        ListMapp.Items.Add("Nessuna")
        ListMapp.Items.Add("Open Street")
        ListMapp.Items.Add("Google Map")
        ListMapp.Items.Add("Bing Map")
        ' Selecting index 0 raises SelectedIndexChanged, which sets the tile provider to none.
        ListMapp.SelectedIndex = 0

    End Sub

    Public Sub New()
        ' Carico il form e al momento di caricamento imposto tutti i controlli in modo da 
        ' far apparire il form nella stessa forma in cui era stato lasciato

        InitializeComponent()

        ' The state is restored first, and the saved size applies only to a normal window. This
        ' keeps a maximized size from becoming the normal one.
        Me.WindowState = My.Settings.ShpFormState
        If My.Settings.ShpFormState = FormWindowState.Normal Then
            Me.Size = My.Settings.ShpFormSize
        End If
    End Sub
    ''' <summary>
    ''' The map takes all space right of the layer list, leaving a 6 px margin and room for the
    ''' coordinate bar underneath. The list and title follow its height and width.
    ''' </summary>
    Private Sub frmShpIn_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        Map.Width = Me.ClientRectangle.Width - Map.Left - 6
        Map.Height = Me.ClientRectangle.Height - Map.Top - LblCoord.Height - 12
        ListLayer.Height = Map.Height
        LblCoord.Top = Map.Top + Map.Height + 6
        LblFile.Top = LblCoord.Top + 3
        LabelTit.Width = Map.Width
    End Sub
    Private Sub BtnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExit.Click
        NumEnt = -1 ' Imposto la variabile a -1 cosi da invalidare l'importazione del file
        Me.Close()
    End Sub

    Private Sub BtnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOpen.Click
        ApriFileShape()
    End Sub
    Private Sub Map_MouseMoveEvent(ByVal sender As Object, ByVal e As AxMapWinGIS._DMapEvents_MouseMoveEvent) Handles Map.MouseMoveEvent
        Dim prX As Double, prY As Double

        ' BtnStop is visible only during an import. Coordinate updates are skipped then so the
        ' label is left alone while DoEvents pumps mouse moves.
        If BtnStop.Visible = True Then
            Exit Sub
        End If
        Map.PixelToProj(e.x, e.y, prX, prY)
        LblCoord.Text = "X = " + Format(prX, "0.000") + " ; Y = " + Format(prY, "0.000")
    End Sub

    Private Sub BtnZoomMeno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnZoomMeno.Click
        ' The map tools do nothing until at least one shapefile is open.
        If NumShp = 0 Then
            Exit Sub
        End If
        Map.CursorMode = MapWinGIS.tkCursorMode.cmZoomOut
    End Sub
    Private Sub BtnPan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPan.Click
        If NumShp = 0 Then
            Exit Sub
        End If
        Map.CursorMode = MapWinGIS.tkCursorMode.cmPan
    End Sub

    Private Sub BtnZoomLimiti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnZoomLimiti.Click
        If NumShp = 0 Then
            Exit Sub
        End If
        Map.ZoomToMaxExtents()
    End Sub

    Private Sub BtnZoomP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnZoomP.Click
        If NumShp = 0 Then
            Exit Sub
        End If
        Map.CursorMode = MapWinGIS.tkCursorMode.cmZoomIn
    End Sub

    Private Sub BtnImpShp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnImpShp.Click
        ImportaFileShape()
    End Sub

    Private Sub BtnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnStop.Click
        ' Subroutine che imposta il flag AnnullaImp a True, cosi da interrompere il processo di importazione
        AnnullaImp = True
    End Sub

    Private Sub BtnMisura_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMisura.Click
        If NumShp = 0 Then
            Exit Sub
        End If
        Map.CursorMode = MapWinGIS.tkCursorMode.cmMeasure
    End Sub

    Private Sub Map_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Map.PreviewKeyDown
        If e.KeyCode = Keys.Escape Then
            If NumShp = 0 Then
                Map.CursorMode = MapWinGIS.tkCursorMode.cmNone
            End If
        End If
    End Sub

    Private Sub ListMapp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListMapp.SelectedIndexChanged
        ' These indices must follow the order the items are added in the Load handler.
        Select Case ListMapp.SelectedIndex
            Case 0
                Map.TileProvider = tkTileProvider.ProviderNone
            Case 1
                Map.TileProvider = tkTileProvider.OpenStreetMap
            Case 2
                Map.TileProvider = tkTileProvider.GoogleSatellite
            Case 3
                Map.TileProvider = tkTileProvider.BingSatellite
        End Select
    End Sub

    Private Sub ListLayer_ItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListLayer.ItemChecked
        Dim i As Int16
        If LoadLayer = True OrElse HandleLayers Is Nothing Then
            Exit Sub
        End If
        ' Rows are 0-based and HandleLayers is 1-based, hence the + 1.
        i = e.Item.Index + 1
        If ListLayer.Items(e.Item.Index).Checked = True Then
            Map.LayerVisible(HandleLayers(i)) = True
        Else
            Map.LayerVisible(HandleLayers(i)) = False
        End If
    End Sub

End Class
