' Gives the point-cloud editing form its theme colours, toolbar layout, translated captions and a
' binary LAS export of the edited points. ImpostaInterfaccia and SistemaInterfaccia only set
' colours and positions of controls declared elsewhere in the form, and SistemaInterfaccia depends
' on the current widths of those controls and on dpiScale. SalvaSuFileLAS first asks
' ParametriNuvolaModificata for the bounds and count of the points whose PFlag is zero. It then
' writes a header built from them and streams the same points as 26-byte records in blocks of one
' thousand. TraduciInterfaccia walks the control tree and the menus, passing each caption and
' tooltip through TraduciDaMemoria.
Imports System.Text
Imports System.ComponentModel
Imports Language.Lingue
Partial Public Class FrmEditNuv
    Inherits System.Windows.Forms.Form


#Region "Dichiarazioni"

    '------Dichiarazioni per i Punti-------
    Private Structure Co2D  ' per il disegno (Pixel devices, Single)
        Dim x As Double
        Dim y As Double
    End Structure

    Private Structure Co3D ' per le Coordinate esterne al programma (Double)
        Dim x As Double
        Dim y As Double
        Dim z As Double
    End Structure

    Private Structure FacciaCubo
        Dim v1 As Short
        Dim v2 As Short
        Dim v3 As Short
        Dim v4 As Short
        Dim baric As Co3D
        Dim Colore As Short
        Dim Txt As Short         'relativo alle texture
    End Structure

    Private Structure NuvOutGraf 'relativo Punti
        Dim Pos As PointF
        Dim Colore As System.Drawing.Color
    End Structure

    Private Structure VectTxt
        Dim nt As Short
        Dim Vertex() As Co3D
    End Structure

    ''' <summary>
    ''' Plain holder of two auto-properties with no logic of its own.
    ''' </summary>
    Private Class DatiNuv
        Public Property PixSize As Short
        Public Property PassoEnt As Integer
    End Class

#End Region

#Region "Controlli"

    Private Sub ImpostaInterfaccia()
        ' Selected-tab and hover colours come from settings with hard-coded defaults and are set
        ' before the theme switch, so they apply whichever theme is chosen.
        TabMenu.SelectedTabBackColor = ConfigLib.ConfigManager.GetSettingColor("ClrTema", "67, 151, 29")
        TabMenu.HoverBorderColor = ConfigLib.ConfigManager.GetSettingColor("ClrTemaScuro", "49, 111, 21")


        ' TemiGraf picks the theme: 0 is dark and 1 is light. Any other number leaves the
        ' remaining colours as designed, and a non-numeric setting makes CInt throw.
        Select Case CInt(ConfigLib.ConfigManager.GetSetting("TemiGraf", "0"))
            Case 0
                BackColor = Color.FromArgb(34, 35, 38)

                ' Items are typed as Object, so ForeColor is set through late binding; items with
                ' empty Text are skipped and keep their colour.
                For Each oTool As Object In TbFile.Items
                    If oTool.Text <> String.Empty Then
                        oTool.Forecolor = Color.White
                    End If
                Next

                For Each oTool As Object In TbVista.Items
                    If oTool.Text <> String.Empty Then
                        oTool.Forecolor = Color.White
                    End If
                Next

                ' BtnViste3DMenu keeps its entries in its own DropDownItems, not in the toolbar's
                ' Items, so they need a loop of their own.
                For Each oTool As ToolStripItem In BtnViste3DMenu.DropDownItems
                    If oTool.Text <> String.Empty Then
                        oTool.ForeColor = Color.White
                    End If
                Next

                For Each oTool As Object In TbSelezione.Items
                    If oTool.Text <> String.Empty Then
                        oTool.Forecolor = Color.White
                    End If
                Next


                '----------TOOLBAR----------

                TbFile.Renderer = New MyToolStripProfRenderer(New MyProfColorTableCollection.DarkColorTheme)
                ' Each toolbar gets its own renderer instance built on the dark colour table.
                TbVista.Renderer = New MyToolStripProfRenderer(New MyProfColorTableCollection.DarkColorTheme)
                TbSelezione.Renderer = New MyToolStripProfRenderer(New MyProfColorTableCollection.DarkColorTheme)


                OpModifCloud.ForeColor = Color.White
                OpNewCloud.ForeColor = Color.White

                LblMax.ForeColor = Color.White
                LblMin.ForeColor = Color.White
                LblTrasp.ForeColor = Color.White

                ListColorNuv.BackColor = Color.FromArgb(34, 35, 38)
                ListPixSizeNuv.BackColor = Color.FromArgb(34, 35, 38)

                ListColorNuv.ForeColor = Color.White
                ListPixSizeNuv.ForeColor = Color.White

                ' The dark theme reads the tab backgrounds from the ClrScuro setting, while the
                ' light branch below uses a fixed grey.
                TabMenu.TabBackColor = ConfigLib.ConfigManager.GetSettingColor("ClrScuro", "24, 25, 28")
                TabMenu.UnselectedTabBackColor = ConfigLib.ConfigManager.GetSettingColor("ClrScuro", "24, 25, 28")

                TabMenu.BorderColor = Color.FromArgb(34, 35, 38)
                TabMenu.SelectedFontColor = Color.White
                TabMenu.UnselectedFontColor = Color.White

                TabFile.BackColor = Color.FromArgb(34, 35, 38)
                TabVista.BackColor = Color.FromArgb(34, 35, 38)
                TabSelezione.BackColor = Color.FromArgb(34, 35, 38)

            ' Mirrors the dark branch with black text and light greys; in this branch the two list
            ' boxes get only a new background, not a new text colour.
            Case 1
                BackColor = Color.FromArgb(220, 220, 220)

                For Each oTool As Object In TbFile.Items
                    If oTool.Text <> String.Empty Then
                        oTool.Forecolor = Color.Black
                    End If
                Next

                For Each oTool As Object In TbVista.Items
                    If oTool.Text <> String.Empty Then
                        oTool.Forecolor = Color.Black
                    End If
                Next

                For Each oTool As ToolStripItem In BtnViste3DMenu.DropDownItems
                    If oTool.Text <> String.Empty Then
                        oTool.ForeColor = Color.Black
                    End If
                Next

                For Each oTool As Object In TbSelezione.Items
                    If oTool.Text <> String.Empty Then
                        oTool.Forecolor = Color.Black
                    End If
                Next


                '----------TOOLBAR---------- 

                TbFile.Renderer = New MyToolStripProfRenderer(New MyProfColorTableCollection.LightColorTheme)
                TbVista.Renderer = New MyToolStripProfRenderer(New MyProfColorTableCollection.LightColorTheme)
                TbSelezione.Renderer = New MyToolStripProfRenderer(New MyProfColorTableCollection.LightColorTheme)

                OpModifCloud.ForeColor = Color.Black
                OpNewCloud.ForeColor = Color.Black

                LblMax.ForeColor = Color.Black
                LblMin.ForeColor = Color.Black
                LblTrasp.ForeColor = Color.Black

                ListColorNuv.BackColor = Color.FromArgb(250, 250, 250)
                ListPixSizeNuv.BackColor = Color.FromArgb(250, 250, 250)

                TabMenu.TabBackColor = Color.FromArgb(220, 220, 220)
                TabMenu.UnselectedTabBackColor = Color.FromArgb(220, 220, 220)

                TabMenu.BorderColor = Color.FromArgb(220, 220, 220)
                TabMenu.SelectedFontColor = Color.Black
                TabMenu.UnselectedFontColor = Color.Black

                TabFile.BackColor = Color.FromArgb(220, 220, 220)
                TabVista.BackColor = Color.FromArgb(220, 220, 220)
                TabSelezione.BackColor = Color.FromArgb(220, 220, 220)

        End Select
    End Sub


#End Region

#Region "Interfaccia"

    Private Sub SistemaInterfaccia()

        ' TbFile starts 12 logical pixels, scaled by dpiScale, right of whichever option button
        ' ends further right. For example, OpModifCloud ending at 120, OpNewCloud at 140 and
        ' dpiScale 1.5 give Left = 158.
        TbFile.Left = CInt(Math.Max((OpModifCloud.Left + OpModifCloud.Width) + (12.0! * dpiScale), (OpNewCloud.Left + OpNewCloud.Width) + (12.0! * dpiScale)))

        ' LblTrasp and LblMax share the same Left. The lines below chain on the new position of
        ' the previous control, so LblMax must move before BarTraspSovr, and the bar before
        ' LblMin.
        LblTrasp.Left = CInt(TbVista.Left + TbVista.Width + (6.0! * dpiScale))
        LblMax.Left = CInt(TbVista.Left + TbVista.Width + (6.0! * dpiScale))

        BarTraspSovr.Left = CInt(LblMax.Left + LblMax.Width + (6.0! * dpiScale))

        LblMin.Left = CInt(BarTraspSovr.Left + BarTraspSovr.Width + (6.0! * dpiScale))

    End Sub

#End Region

#Region "Speciali"

    ''' <summary>
    ''' Returns through ByRef the bounding box and count of the active points, those with PFlag
    ''' zero, scanning indices 1 to NNump. The ±9E+30 starting values are replaced by the first
    ''' active point; if no point is active they come back unchanged and nmNp is 0.
    ''' </summary>
    Private Sub ParametriNuvolaModificata(ByRef nmMaxX As Double, ByRef nmMaxY As Double, ByRef nmMaxZ As Double, ByRef nmMinX As Double, ByRef nmMinY As Double, ByRef nmMinZ As Double, ByRef nmNp As Integer)
        'Massimo e minimo nella posizione
        nmMaxX = -9.0E+30
        nmMaxY = -9.0E+30
        nmMaxZ = -9.0E+30
        nmMinX = 9.0E+30
        nmMinY = 9.0E+30
        nmMinZ = 9.0E+30

        'Se punto attivo
        Dim Pok As Integer = 0
        For i As Integer = 1 To NNump
            If PFlag(i) = 0 Then
                Pok += 1
                If Nxs(i) > nmMaxX Then nmMaxX = Nxs(i)
                If Nys(i) > nmMaxY Then nmMaxY = Nys(i)
                If Nzs(i) > nmMaxZ Then nmMaxZ = Nzs(i)
                If Nxs(i) < nmMinX Then nmMinX = Nxs(i)
                If Nys(i) < nmMinY Then nmMinY = Nys(i)
                If Nzs(i) < nmMinZ Then nmMinZ = Nzs(i)
            End If
        Next
        nmNp = Pok
    End Sub


    ''' <summary>
    ''' Writes the active points to FileLas as LAS point format 2 records: XYZ as scaled 32-bit
    ''' integers relative to the cloud centre, eight zero bytes, then 16-bit RGB. FileMode.Create
    ''' replaces any existing file of that name.
    ''' </summary>
    Private Sub SalvaSuFileLAS(ByVal FileLas As String)
        Dim aEncoding As New UnicodeEncoding(False, True)
        Dim aFileStream As New IO.FileStream(FileLas, IO.FileMode.Create)
        Dim aBinaryW As New IO.BinaryWriter(aFileStream, aEncoding)
        Dim buf(), buffer() As Byte
        Dim i, ctot As Integer
        Dim passo, BufLen As Short
        Dim LasBuffer() As Byte
        Dim CoupTemp As Co3D
        ' Room for lp = 1000 records of 26 bytes each, so points go to disk in 26000-byte blocks
        ' instead of one write per point.
        LasBuffer = New Byte(25999) {}
        Dim lp As Integer = 1000

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' Cursor and progress bar are restored on both exit paths, the catch and the normal end.
        ProgBar.Visible = True

        Dim xMax As Double
        Dim yMax As Double
        Dim zMax As Double
        Dim xMin As Double
        Dim yMin As Double
        Dim zMin As Double
        Dim np As Integer
        ' The offset is the centre of the bounding box. With no active points the sentinels give
        ' 9E+30 + (-9E+30 - 9E+30) / 2 = 0 on each axis.
        ParametriNuvolaModificata(xMax, yMax, zMax, xMin, yMin, zMin, np)
        CoupTemp.x = xMin + (xMax - xMin) / 2
        CoupTemp.y = yMin + (yMax - yMin) / 2
        CoupTemp.z = zMin + (zMax - zMin) / 2

        ' 'Scrittura su file LAS------------------------------------------------------------------------
        buf = New Byte(3) {}
        buf(0) = 76 : buf(1) = 65 : buf(2) = 83 : buf(3) = 70          'File Signature = "LASF"
        aBinaryW.Write(buf)
        buf = New Byte(1) {}
        buf(0) = 1 : buf(1) = 0                        'File Source ID(Lo): 
        aBinaryW.Write(buf)
        buf(0) = 0 : buf(1) = 0                        'Global Encoding
        aBinaryW.Write(buf)
        ' Sixteen zero bytes fill the project identifier fields of the header.
        buf = New Byte(15) {}
        aBinaryW.Write(buf)
        buf = New Byte(0) {}
        buf(0) = 1                                       'Version Major
        aBinaryW.Write(buf)
        buf(0) = 1                                       'Version Minor
        aBinaryW.Write(buf)
        ' The same 32-byte block, zero after its first six bytes, is written twice, once for each
        ' of the two identifier fields.
        buf = New Byte(31) {}
        buf(0) = 84 : buf(1) = 104 : buf(2) = 111 : buf(3) = 112 : buf(4) = 111 : buf(5) = 115 'System Identifier = "Drasanex"
        aBinaryW.Write(buf)
        aBinaryW.Write(buf)                                                                     'Generating Software = "Drasanex"
        buf = New Byte(0) {}
        ' Creation day and year come from the local clock at export time, written as 16-bit
        ' little-endian values.
        buf = BitConverter.GetBytes(Convert.ToUInt16(Now().DayOfYear))  'File Creation Day of year
        aBinaryW.Write(buf.ToArray)
        buf = BitConverter.GetBytes(Convert.ToUInt16(Now().Year))       'File Creation Year
        aBinaryW.Write(buf.ToArray)
        buf = New Byte(1) {}
        buf(0) = 227 : buf(1) = 0                                 'Header Size
        aBinaryW.Write(buf)
        buf = New Byte(3) {}
        ' 321 is where the point data begins; the Seek after the header returns to this same
        ' position before the records are written.
        buf = BitConverter.GetBytes(321UI)                                      'Offset To point data
        aBinaryW.Write(buf.ToArray)
        buf = BitConverter.GetBytes(1UI)                                        'Number of Variable length Records
        aBinaryW.Write(buf.ToArray)
        buf = New Byte(0) {}
        buf(0) = 2                                                                  'Point Data Format ID()
        aBinaryW.Write(buf)
        buf = New Byte(1) {}
        ' 26 is the length of each point record and must match the 26-byte stride used when
        ' filling LasBuffer.
        buf(0) = 26 : buf(1) = 0                                                    'Point contains Extra Byte  
        aBinaryW.Write(buf)
        buf = New Byte(3) {}
        ' np counts only active points, the same ones the loop writes, so the header count and the
        ' record count agree.
        buf = BitConverter.GetBytes(np)                                             'Number Of point records
        aBinaryW.Write(buf.ToArray)
        ' Twenty zero bytes leave the five per-return point counts at zero.
        buf = New Byte(19) {}
        aBinaryW.Write(buf)                                                         'Number of point by return
        buf = New Byte(7) {}
        ' A scale of 0.0001 on every axis pairs with the multiplication by 10000 in the loop, so
        ' stored integers times the scale plus the offset give back the coordinates.
        buf = BitConverter.GetBytes(0.0001)                                         'X,Y,Z Scale factor
        aBinaryW.Write(buf.ToArray)
        aBinaryW.Write(buf.ToArray)
        aBinaryW.Write(buf.ToArray)
        buf = BitConverter.GetBytes(CoupTemp.x)                                     'X,Y,Z Offset
        aBinaryW.Write(buf.ToArray)
        buf = BitConverter.GetBytes(CoupTemp.y)
        aBinaryW.Write(buf.ToArray)
        buf = BitConverter.GetBytes(CoupTemp.z)
        aBinaryW.Write(buf.ToArray)
        ' Extents go max then min for each axis, the order the LAS header uses.
        buf = BitConverter.GetBytes(xMax)
        aBinaryW.Write(buf.ToArray)
        buf = BitConverter.GetBytes(xMin)
        aBinaryW.Write(buf.ToArray)
        buf = BitConverter.GetBytes(yMax)
        aBinaryW.Write(buf.ToArray)
        buf = BitConverter.GetBytes(yMin)
        aBinaryW.Write(buf.ToArray)
        buf = BitConverter.GetBytes(zMax)
        aBinaryW.Write(buf.ToArray)
        buf = BitConverter.GetBytes(zMin)
        aBinaryW.Write(buf.ToArray)                                                 'Max and Min Coordinate Extent
        buf = New Byte(7) {}
        aBinaryW.Write(buf)
        aBinaryW.Write(buf)
        buf = New Byte(3) {}
        aBinaryW.Write(buf)                                                         'aBinaryW Data Start 
        buf = New Byte(7) {}
        buf = BitConverter.GetBytes(Convert.ToUInt64(np))                           'Number Of point record(8 Byte)
        aBinaryW.Write(buf.ToArray)
        buf = New Byte(119) {}
        aBinaryW.Write(buf)
        aBinaryW.Seek(321, IO.SeekOrigin.Begin)                                     'E ora posiziona il puntatore alla posizione dei dati.

        '-------------punto 0 (standard file LAS)--------------------
        buffer = New Byte(7) {}

        '----------------------
        ctot = 0
        Try

            '-----Writing-----
            For c As Integer = 1 To NNump
                If PFlag(c) = 0 Then

                    ' Progress runs from 0 to 99 over the loop index of all points, active or not.
                    ' For example, NNump 400 and c 100 give 24.75, which CShort rounds to 25.
                    ' BufLen keeps the last value, so ProgBar is touched only when the percentage
                    ' changes.
                    passo = CShort(99 / NNump * c)
                    If BufLen <> passo Then
                        ProgBar.Value = passo
                    End If

                    ' Each coordinate becomes an Int32 of ten-thousandths relative to the centre:
                    ' x 102.5 with offset 100 gives 25000. A point more than about 214748 units
                    ' from the centre overflows CInt; the catch below then stops the export with a
                    ' message.
                    buf = BitConverter.GetBytes(CInt((Nxs(c) - CoupTemp.x) * 10000)) 'X
                    Array.Copy(buf, 0, LasBuffer, 0 + (ctot * 26), 4)
                    buf = BitConverter.GetBytes(CInt((Nys(c) - CoupTemp.y) * 10000)) 'Y
                    Array.Copy(buf, 0, LasBuffer, 4 + (ctot * 26), 4)
                    buf = BitConverter.GetBytes(CInt((Nzs(c) - CoupTemp.z) * 10000)) 'Z
                    Array.Copy(buf, 0, LasBuffer, 8 + (ctot * 26), 4)
                    ' Bytes 12 to 19 of the record, the fields between coordinates and colour, are
                    ' copied from the zero-filled buffer.
                    Array.Copy(buffer, 0, LasBuffer, 12 + (ctot * 26), 8)           'Old stuff

                    'Variabili che contengono Il codice del colore nel nuovo formato. Esso è bastato sui valori a 16bit.
                    'Ma dato che nel programma è permanenti valori da 0 a 255, occorre eseguiregalcune operazioni di bit-shift per aggiuntare i byte
                    'R = Val << 8 + Val
                    System.Array.Copy(BitConverter.GetBytes(CUShort(NcolorOrig(c).R * 256 + NcolorOrig(c).R)), 0, LasBuffer, 20 + (ctot * 26), 2)  'Red Channel
                    ' Example: a channel value of 200 becomes 200 * 256 + 200 = 51400, and 255
                    ' becomes 65535.
                    System.Array.Copy(BitConverter.GetBytes(CUShort(NcolorOrig(c).G * 256 + NcolorOrig(c).G)), 0, LasBuffer, 22 + (ctot * 26), 2)  'Green Channel
                    System.Array.Copy(BitConverter.GetBytes(CUShort(NcolorOrig(c).B * 256 + NcolorOrig(c).B)), 0, LasBuffer, 24 + (ctot * 26), 2)  'Blu Channel


                    ctot += 1
                    ' When the block holds lp records it is written whole, and filling starts
                    ' again at offset 0.
                    If ctot = lp Then
                        aBinaryW.Write(LasBuffer)
                        ctot = 0
                    End If
                    BufLen = passo
                End If
            Next

            'Scrivo l'ultimo array, se dimensionato.
            If ctot < lp Then
                ' A full block resets ctot to zero, so ctot is always below lp here and this
                ' branch always runs. ReDim trims the buffer to 26 * ctot bytes; when ctot is 0
                ' the array becomes empty and nothing more is written.
                ReDim Preserve LasBuffer(26 * ctot - 1)
                aBinaryW.Write(LasBuffer)
            End If

            'Chiudo il file e libero memoria.
            aBinaryW.Flush

        Catch ex As Exception
            ' On any failure inside the loop the user sees the translated text plus the exception
            ' message. The writer and stream are closed, and the partly written file stays on
            ' disk.
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato nella creazione del file ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

            aBinaryW.Close()
            aFileStream.Close()
            aBinaryW.Dispose()
            aFileStream.Dispose()

            ProgBar.Visible = False
            Cursor.Current = Cursors.Default
            Exit Sub
        End Try


        ' Closing the BinaryWriter also closes its stream, so the Close and Dispose calls that
        ' follow act on objects that are already closed.
        aBinaryW.Close()
        aFileStream.Close()
        aBinaryW.Dispose()
        aFileStream.Dispose()

        ProgBar.Visible = False
        Cursor.Current = Cursors.Default
    End Sub

#End Region

#Region "Traduzione"

    ''' <summary>
    ''' Traduce la vista corrente dell'interfaccia.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        ' Traduci il titolo della finestra
        Me.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(Me.Text)

        ' Traduci dinamicamente tutti i controlli nel form
        TraduciControlli(Me.Controls, Me.components)

        ' Traduci dinamicamente le voci nel menu contestuale se specificato
        TraduciContextMenuStrip(PopUpSelezione)
    End Sub

    ''' <summary>
    ''' Traduzione ricorsiva dei controlli.
    ''' </summary>
    ''' <param name="controls">Contiene una raccolta dei controlli da tradurre.</param>
    ''' <param name="components">Componenti associati al form.</param>
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection, ByVal components As IContainer)
        ' Traduzione dei controlli
        For Each ctrl As Control In controls

            ' Select Case True runs the first Case whose type test holds. Controls of other types
            ' keep their text but are still descended into below.
            Select Case True
                Case TypeOf ctrl Is Button, TypeOf ctrl Is Label, TypeOf ctrl Is CheckBox, TypeOf ctrl Is RadioButton, TypeOf ctrl Is TabPage, TypeOf ctrl Is GroupBox
                    ctrl.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is ToolStrip
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                Case TypeOf ctrl Is ContextMenuStrip
                    TraduciContextMenuStrip(CType(ctrl, ContextMenuStrip))
            End Select

            ' Se ci sono controlli figli, richiama la funzione ricorsivamente
            If ctrl.HasChildren Then
                ' The recursion passes Me.components rather than the components parameter, which
                ' the method never reads.
                TraduciControlli(ctrl.Controls, Me.components)
            End If
        Next

        ' Traduzione dei ContextMenuStrip definiti nei componenti
        If Me.components IsNot Nothing Then
            ' This loop sits outside the control loop, so it runs in every recursive call, not
            ' only the outermost one.
            For Each comp As Object In Me.components.Components
                If TypeOf comp Is ContextMenuStrip Then
                    TraduciContextMenuStrip(CType(comp, ContextMenuStrip))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Traduce dinamicamente tutti gli elementi di un ToolStrip.
    ''' </summary>
    ''' <param name="toolStrip"></param>
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        For Each item As ToolStripItem In toolStrip.Items
            Select Case True
                ' Buttons and labels get both text and tooltip translated. Menu items get text
                ' only, and their children go through TraduciToolStripMenuItems. Any other item
                ' type, such as separators, is left as is.
                Case TypeOf item Is ToolStripButton, TypeOf item Is ToolStripLabel
                    item.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                    item.ToolTipText = ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
                Case TypeOf item Is ToolStripMenuItem
                    item.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                    TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
                ' Drop-down buttons get their text and tooltip translated here; their
                ' DropDownItems are handled by a separate walk.
                Case TypeOf item Is ToolStripDropDownButton
                    item.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                    item.ToolTipText = ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
                    TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton))
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Traduce dinamicamente tutte le voci di un ToolStripMenuItem.
    ''' </summary>
    ''' <param name="menuItem"></param>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        ' Unlike TraduciToolStripMenuItem, every child has text and tooltip translated whatever
        ' its type, and only ToolStripMenuItem children are descended into.
        For Each item As ToolStripItem In menuItem.DropDownItems
            item.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(DirectCast(item, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Traduce dinamicamente tutte le voci di un ToolStripDropDownButton.
    ''' </summary>
    ''' <param name="dropDownButton"></param>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        ' Same walk as TraduciToolStripMenuItems, applied to a drop-down button's own items.
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            item.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(DirectCast(item, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Traduce dinamicamente tutte le voci in un ContextMenuStrip.
    ''' </summary>
    ''' <param name="contextMenu">Contiene il ContextMenuStrip da tradurre.</param>
    Private Sub TraduciContextMenuStrip(ByVal contextMenu As ContextMenuStrip)
        ' A Nothing menu is simply ignored.
        If contextMenu IsNot Nothing Then
            ' Traduci le voci del menu contestuale
            For Each item As ToolStripItem In contextMenu.Items
                TraduciToolStripMenuItem(item)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Traduce dinamicamente voci nei sottomenu con effetto ricorsivo.
    ''' </summary>
    ''' <param name="item">Item contenente informazioni per la traduzione.</param>
    Private Sub TraduciToolStripMenuItem(ByVal item As ToolStripItem)
        ' Traduci la voce del menu corrente
        If TypeOf item Is ToolStripMenuItem Then
            ' Only ToolStripMenuItem entries are translated, and only their text, not their
            ' tooltips. Separators and other items, with anything beneath them, are skipped.
            Dim menuItem As ToolStripMenuItem = CType(item, ToolStripMenuItem)
            menuItem.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(menuItem.Text)

            ' Traduci eventuali sotto-voci
            For Each subItem As ToolStripItem In menuItem.DropDownItems
                TraduciToolStripMenuItem(subItem)
            Next
        End If
    End Sub

#End Region

End Class
