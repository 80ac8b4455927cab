' Lets the user select, delete, restore and save points in a point cloud. Each routine projects
' the points into the current 2D view, using the view angles in gon and the CoPtOss offset, then
' tests the projected point against a rectangle, circle, polygon, click position or percentage
' rule. Every point has a state in PFlag: 0 means shown and not selected, 1 means selected, and 2
' means deleted. The point arrays and PFlag are 1-based up to NNump. Editing routines change
' PFlag, set Modificato and redraw through DisegnaGrafica3D. ConfermaNuvolaModificata then
' compacts the arrays and can write them to a NUV file.
Option Explicit On

Imports Language.Lingue.ModGlobalTranslate
Imports EvreRia
Imports System.IO

Partial Public Class FrmEditNuv
    Inherits System.Windows.Forms.Form

#Region "Routines per selezioni punti nuvola"
    ''' <summary>
    ''' Adds every point whose projection falls inside the dragged rectangle to the selection.
    ''' Earlier selections are kept, because flags are only ever set to 1 here.
    ''' </summary>
    Private Sub SelezionePuntiNuvola(ByVal Intersez As Boolean)
        Dim i As Integer
        Dim Seno As Double
        Dim Coseno As Double
        Dim Seno1 As Double
        Dim Coseno1 As Double
        Dim P As Co2D

        ' The angles are in gon, where a full turn is 400, so the factor PI/200 converts them to
        ' radians for Sin and Cos.
        Seno = Math.Sin(AngOriz * Math.PI / 200)
        Coseno = Math.Cos(AngOriz * Math.PI / 200)
        Seno1 = Math.Sin(AngVert * Math.PI / 200)
        Coseno1 = Math.Cos(AngVert * Math.PI / 200)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        For i = 1 To NNump
            P.x = From3Dto2DX(Nxs(i) - CoPtOss.x, Nys(i) - CoPtOss.y, Nzs(i) - CoPtOss.z, Seno, Coseno, Seno1, Coseno1)
            P.y = From3Dto2DY(Nxs(i) - CoPtOss.x, Nys(i) - CoPtOss.y, Nzs(i) - CoPtOss.z, Seno, Coseno, Seno1, Coseno1)
            ' The bounds are not reordered, so P1Click must hold the lower x and y and P2Click the
            ' upper ones. Otherwise no point can pass the test.
            If (P.x <= P2Click.x) And (P.x >= P1Click.x) And (P.y <= P2Click.y) And (P.y >= P1Click.y) Then
                ' The flag is set to 1 whatever it was before, so a deleted point (2) inside the
                ' rectangle becomes selected again.
                PFlag(i) = 1
            End If
        Next

        DisegnaGrafica3D(BufferGraphic3D, False)

        Modificato = True

        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Selects points whose projection lies within a circle centred on P1Click. The circle passes
    ''' through P2Click.
    ''' </summary>
    Private Sub SelezionaPuntiConCirconferenza()
        Dim Raggio As Single
        Dim i As Integer
        Dim Seno As Double
        Dim Coseno As Double
        Dim Seno1 As Double
        Dim Coseno1 As Double
        Dim P As Co2D

        ' The radius is the distance between the two clicks. For example, clicks at (0,0) and
        ' (3,4) give a radius of 5.
        Raggio = CSng(Math.Sqrt((P1Click.x - P2Click.x) ^ 2 + (P1Click.y - P2Click.y) ^ 2))

        Seno = Math.Sin(AngOriz * Math.PI / 200)
        Coseno = Math.Cos(AngOriz * Math.PI / 200)
        Seno1 = Math.Sin(AngVert * Math.PI / 200)
        Coseno1 = Math.Cos(AngVert * Math.PI / 200)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        For i = 1 To NNump
            P.x = From3Dto2DX(Nxs(i) - CoPtOss.x, Nys(i) - CoPtOss.y, Nzs(i) - CoPtOss.z, Seno, Coseno, Seno1, Coseno1)
            P.y = From3Dto2DY(Nxs(i) - CoPtOss.x, Nys(i) - CoPtOss.y, Nzs(i) - CoPtOss.z, Seno, Coseno, Seno1, Coseno1)
            If CSng(Math.Sqrt((P1Click.x - P.x) ^ 2 + (P1Click.y - P.y) ^ 2)) <= Raggio Then
                PFlag(i) = 1
            End If
        Next

        DisegnaGrafica3D(BufferGraphic3D, False)

        Modificato = True

        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns the index of the first point, in index order, whose projection lies in a small
    ''' square around the click. This is not necessarily the nearest point. Returns -1 when no point
    ''' is close enough.
    ''' </summary>
    Private Function IndicePuntoNuvolaSelezionato(ByVal clickX As Single, ByVal clickY As Single) As Integer
        Dim P As Co2D
        Dim Seno As Double
        Dim Coseno As Double
        Dim Seno1 As Double
        Dim Coseno1 As Double
        Dim Pto As Co2D
        Dim i As Integer

        Seno = Math.Sin(AngOriz * Math.PI / 200)
        Coseno = Math.Cos(AngOriz * Math.PI / 200)
        Seno1 = Math.Sin(AngVert * Math.PI / 200)
        Coseno1 = Math.Cos(AngVert * Math.PI / 200)

        Pto.x = ScreenToRealX3D(clickX)
        Pto.y = ScreenToRealY3D(clickY)

        ' The tolerance is 10 divided by FattScreen3D, so it shrinks in model units as
        ' FattScreen3D grows. With FattScreen3D = 2 the square has a half-side of 5.
        Dim zoomTolleranza As Single = CSng(10 / FattScreen3D)

        For i = 1 To NNump
            P.x = From3Dto2DX(Nxs(i) - CoPtOss.x, Nys(i) - CoPtOss.y, Nzs(i) - CoPtOss.z, Seno, Coseno, Seno1, Coseno1)
            P.y = From3Dto2DY(Nxs(i) - CoPtOss.x, Nys(i) - CoPtOss.y, Nzs(i) - CoPtOss.z, Seno, Coseno, Seno1, Coseno1)
            If (P.x > (Pto.x - zoomTolleranza)) And (P.x < (Pto.x + zoomTolleranza)) And _
            (P.y > (Pto.y - zoomTolleranza)) And (P.y < (Pto.y + zoomTolleranza)) Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Selects points whose projection lies inside the polygon PoliSel, and shows progress on
    ''' ProgBar while it scans.
    ''' </summary>
    Private Sub SelezioneConPoligono()
        Dim i As Integer
        Dim Contatore As Integer = 0
        Dim Seno As Double
        Dim Coseno As Double
        Dim Seno1 As Double
        Dim Coseno1 As Double
        Dim P As Co2D
        Dim polyMinX, polyMinY, polyMaxX, polyMaxY As Single

        Seno = Math.Sin(AngOriz * Math.PI / 200)
        Coseno = Math.Cos(AngOriz * Math.PI / 200)
        Seno1 = Math.Sin(AngVert * Math.PI / 200)
        Coseno1 = Math.Cos(AngVert * Math.PI / 200)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' The bounding box of the polygon is found first. The cheap box test then skips the
        ' ray-casting test for most points.
        TrovaLimitiPoligonoSelezione(polyMinX, polyMinY, polyMaxX, polyMaxY, PoliSel)

        ProgBar.Value = 0
        ProgBar.Visible = True
        ProgBar.Refresh()

        For i = 1 To NNump
            Contatore += 1
            P.x = From3Dto2DX(Nxs(i) - CoPtOss.x, Nys(i) - CoPtOss.y, Nzs(i) - CoPtOss.z, Seno, Coseno, Seno1, Coseno1)
            P.y = From3Dto2DY(Nxs(i) - CoPtOss.x, Nys(i) - CoPtOss.y, Nzs(i) - CoPtOss.z, Seno, Coseno, Seno1, Coseno1)
            ' The progress bar is updated every 10000 points. With NNump = 50000, the first update
            ' sets 10000/50000*100 = 20.
            If Contatore >= 10000 Then
                ProgBar.Value = CInt(i / NNump * 100)
                Contatore = 0
            End If
            If (P.x > polyMinX) And (P.x < polyMaxX) And _
            (P.y > polyMinY) And (P.y < polyMaxY) Then
                If PtoInsidePolygon(PoliSel, P.x, P.y) Then PFlag(i) = 1
            End If
        Next
        ProgBar.Visible = False
        ProgBar.Value = 0

        Modificato = True

        DisegnaGrafica3D(BufferGraphic3D, False)
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Even-odd ray-casting test. Each polygon edge crossed by a ray going right from the point
    ''' flips Inside, so an odd count of crossings means inside.
    ''' </summary>
    Private Function PtoInsidePolygon(ByVal poly() As Co2D, ByVal pntX As Double, ByVal pntY As Double) As Boolean
        Dim numOfPnts As Integer = poly.Length
        Dim Inside As Boolean = False

        ' Only elements 1 to Length-1 are used; element 0 is skipped. Starting j at the last
        ' element makes the first edge the closing edge from the last vertex back to vertex 1.
        Dim i As Integer = 1
        Dim j As Integer = numOfPnts - 1
        While (i < numOfPnts)
            ' AndAlso ensures the division runs only when the two y values are on opposite sides
            ' of pntY. They therefore differ, and the divisor is never zero.
            If ((poly(i).y > pntY) <> (poly(j).y > pntY)) AndAlso (pntX < (poly(j).x - poly(i).x) * (pntY - poly(i).y) / (poly(j).y - poly(i).y) + poly(i).x) Then
                Inside = Not Inside
            End If
            ' Interlocked.Increment raises i and returns the new value. The second argument is
            ' then evaluated as the old i, so Min sets j to the previous vertex.
            j = Math.Min(Threading.Interlocked.Increment(i), i - 1)
        End While

        Return Inside
    End Function

    ''' <summary>
    ''' Winding-angle test that returns a code. It returns 0 for fewer than 3 vertices, and 2 when
    ''' the point is within Teta/10 of a vertex in both x and y. It returns 3 when the point lies
    ''' exactly on an edge, 1 when the total angle is near zero, 4 when it exceeds PI, and 0
    ''' otherwise.
    ''' </summary>
    Private Function PtoInside(ByVal Punti() As Co2D, ByVal napex As Integer, ByVal xpt As Double, ByVal ypt As Double) As Short
        Dim start, finish, total As Double
        Dim xtmp, ytmp As Double
        Dim i As Integer
        If napex < 3 Then Return 0
        For i = 1 To napex
            If Math.Abs(xpt - Punti(i).x) < Teta / 10 And Math.Abs(ypt - Punti(i).y) < Teta / 10 Then Return CByte(2)
        Next i
        total = 0 : start = 0 : finish = 0
        ' Only the pairs (1,2) up to (napex-1,napex) are summed. The closing edge is counted only
        ' when vertex napex repeats vertex 1.
        For i = 1 To napex - 1
            start = Math.Atan2(Punti(i).y - ypt, Punti(i).x - xpt)
            xtmp = (Punti(i + 1).x - xpt) * Math.Cos(start) + (Punti(i + 1).y - ypt) * Math.Sin(start)
            ' Rotating by start makes finish the signed angle from vertex i to vertex i+1 as seen
            ' from the point. This angle lies in (-PI, PI].
            finish = Math.Atan2((Punti(i + 1).y - ypt) * Math.Cos(start) - (Punti(i + 1).x - xpt) * Math.Sin(start), xtmp)
            ' An angle of exactly PI means the two vertices lie in opposite directions from the
            ' point, so the point lies on the segment between them.
            If finish = Math.PI Then Return CByte(3)
            total = total + finish
        Next i
        If Math.Abs(total) < Teta Then
            Return CByte(1)
        ElseIf Math.Abs(total) > Math.PI Then
            Return CByte(4)
        Else
            Return CByte(0)
        End If
    End Function

    ''' <summary>
    ''' Computes the axis-aligned bounding box of PoliSel elements 1 to Nps. Because i is a Short,
    ''' Nps must fit in a Short.
    ''' </summary>
    Private Sub TrovaLimitiPoligonoSelezione(ByRef PminX As Single, ByRef PminY As Single, ByRef PmaxX As Single, ByRef PmaxY As Single, ByVal PoliSel() As Co2D)
        Dim i As Short
        ' The large sentinels are replaced by the first vertex. If Nps is below 1 they remain,
        ' with min greater than max, so the box test rejects every point.
        PminX = 9.0E+30! : PminY = 9.0E+30! : PmaxX = -9.0E+30! : PmaxY = -9.0E+30!
        For i = 1 To Nps
            If PoliSel(i).x < PminX Then PminX = CSng(PoliSel(i).x)
            If PoliSel(i).y < PminY Then PminY = CSng(PoliSel(i).y)
            If PoliSel(i).x > PmaxX Then PmaxX = CSng(PoliSel(i).x)
            If PoliSel(i).y > PmaxY Then PmaxY = CSng(PoliSel(i).y)
        Next i
    End Sub
#End Region

#Region "Routines Menu File"
    ''' <summary>
    ''' Turns the current selection into deletions. Each selected point is set to 2, which hides it
    ''' and drops it from the visible count. The user is warned if nothing was selected.
    ''' </summary>
    Private Sub CancellaSelezione()
        Dim i As Integer
        Dim Contatore As Integer = 0
        Dim Trovato As Boolean = False

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ProgBar.Value = 0
        ProgBar.Visible = True
        ProgBar.Refresh()

        For i = 1 To NNump
            Contatore += 1
            If Contatore >= 10000 Then
                ProgBar.Value = CInt(i / NNump * 100)
                Contatore = 0
                ProgBar.Refresh()
            End If
            If PFlag(i) = 1 Then
                PFlag(i) = 2
                Trovato = True
            End If
        Next
        ProgBar.Visible = False
        ProgBar.Value = 0
        ' Modificato, the redraw and the point count change only when at least one point was
        ' deleted.
        If Trovato Then
            Modificato = True
            DisegnaGrafica3D(BufferGraphic3D, False)
            CalcolaNumeroPunti()
        Else
            MessageBox.Show(TradGlob.Traduci("I punti da eliminare vanno prima selezionati", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Clears the selection by setting flags 1 back to 0. Deleted points (2) stay deleted, and
    ''' Modificato is left unchanged.
    ''' </summary>
    Private Sub AnnullaSelezione()
        Dim i As Integer
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        For i = 1 To NNump
            If PFlag(i) = 1 Then
                PFlag(i) = 0
            End If
        Next
        DisegnaGrafica3D(BufferGraphic3D, False)
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' After confirmation, undoes all selections and deletions by setting every flag to 0. It also
    ''' resets the CoPtOss offset to the origin and clears Modificato.
    ''' </summary>
    Private Sub RipristinaNuvola()
        Dim i As Integer
        If MessageBox.Show(TradGlob.Traduci("Ripristinare la nuvola originaria annullando l'eventuale cancellazione di punti ?", striLingua, "TabMsg"), TradGlob.Traduci("Ripritina nuvola", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Return
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        For i = 1 To NNump
            PFlag(i) = 0
        Next
        DisegnaGrafica3D(BufferGraphic3D, False)
        CoPtOss.x = 0
        CoPtOss.y = 0
        CoPtOss.z = 0
        Modificato = False
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Applies the edits. With OpNewCloud checked it first asks for a target NUV file, and a
    ''' cancelled dialog aborts. Otherwise the user must confirm, because the change cannot be
    ''' undone.
    ''' </summary>
    Private Sub ConfermaNuvolaModificata()
        Dim i, ii As Integer

        If OpNewCloud.Checked Then
            Using fDialog As New SaveFileDialog()
                fDialog.FileName = ""
                fDialog.Filter = "File NUV (*.nuv)|*.nuv"
                fDialog.FilterIndex = 0
                If (fDialog.ShowDialog() = DialogResult.OK) Then
                    Me.FileNewCloud = fDialog.FileName
                Else
                    fDialog.Dispose()
                    Return
                End If
            End Using
        Else
            If MessageBox.Show(TradGlob.Traduci("Confermi la modifica della nuvola ? L'operazione non potrà essere annullata", striLingua, "TabMsg"), TradGlob.Traduci("Conferma nuvola", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                Return
            End If
            Me.FileNewCloud = ""
        End If

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ii = 0
        ' Only points with flag 0 are kept, so points that are still selected (1) are dropped
        ' along with the deleted ones. The write index ii never passes i, so no element is
        ' overwritten before it is read. For example, flags 0,2,0 move points 1 and 3 to positions
        ' 1 and 2.
        For i = 1 To NNump
            If PFlag(i) = 0 Then
                ii += 1
                Nxs(ii) = Nxs(i)
                Nys(ii) = Nys(i)
                Nzs(ii) = Nzs(i)
                NcolorOrig(ii) = NcolorOrig(i)
            End If
        Next i
        ' The arrays are cut to an upper bound of ii. PFlag is not compacted and keeps its old
        ' length and order.
        ReDim Preserve Nxs(ii)
        ReDim Preserve Nys(ii)
        ReDim Preserve Nzs(ii)
        ReDim Preserve NcolorOrig(ii)
        NNump = ii
        If Me.OpNewCloud.Checked Then
            SalvaNuvolaNuv(Me.FileNewCloud)
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes the form without applying edits. When Modificato is set, the user is asked first.
    ''' NNump is set to 0 here, whereas the confirm path leaves it at the number of kept points.
    ''' </summary>
    Private Sub AnnullaComando()
        If Modificato Then
            If MessageBox.Show(TradGlob.Traduci("Chiudere la nuvola annullando le modifiche ai punti ?", striLingua, "TabMsg"), TradGlob.Traduci("Edita nuvola", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
        End If
        Me.NNump = 0
        Me.Close()
    End Sub

    ''' <summary>
    ''' Swaps the flags 0 and 1 of every point. Deleted points (2) are left unchanged.
    ''' </summary>
    Private Sub InvertiSelezione()
        Dim i As Integer
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        For i = 1 To NNump
            If PFlag(i) = 1 Then
                PFlag(i) = 0
            ElseIf PFlag(i) = 0 Then
                PFlag(i) = 1
            End If
        Next
        Modificato = True
        DisegnaGrafica3D(BufferGraphic3D, False)
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Counts the points that are still shown (flags 0 and 1) and displays the count in LblNumP.
    ''' </summary>
    Private Sub CalcolaNumeroPunti()
        Dim i As Integer
        Dim NPuntiVisibili As Integer = 0
        For i = 1 To NNump
            If PFlag(i) = 0 Or PFlag(i) = 1 Then
                NPuntiVisibili += 1
            End If
        Next
        LblNumP.Text = NPuntiVisibili.ToString.Trim
    End Sub

    ''' <summary>
    ''' Selects about the given percentage of unselected points, spread evenly through the index
    ''' order.
    ''' </summary>
    Private Sub SelezionaPercentuale()
        Dim i As Integer
        Dim PercSel As Short
        Dim Contat As Short = 0
        Dim Interv As Short
        Dim Perc As String

        Perc = ThpInputBox.Show(TradGlob.Traduci("Inserire la percentuale dei punti da selezionare", striLingua, "TabMsg"), TradGlob.Traduci("Seleziona per percentuale", striLingua, "TabMsg"), "10", -1, -1)
        If Perc = "" Then Exit Sub
        ' The value must lie strictly between 0 and 100, and an empty answer from the input box
        ' cancels.
        If Val(Perc) <= 0 Or Val(Perc) >= 100 Then
            MessageBox.Show(TradGlob.Traduci("Inserire un valore compreso tra 1 e 99", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        PercSel = CShort(Val(Perc))
        ' Interv is the spacing between selected points. For 10 percent, Int(100/10) = 10.
        Interv = CShort(Int(100 / PercSel))
        ' The scan starts at index PercSel/2, which is 5 for 10 percent. Contat counts only points
        ' that are not selected, and it restarts after reaching 100.
        For i = CInt(PercSel / 2) To NNump
            If PFlag(i) = 0 Then Contat += 1S
            If Contat < 100 Then
                ' A point is selected when Contat-1 is a multiple of Interv. For 10 percent,
                ' counts 1, 11, ..., 91 are selected, which gives 10 points in every 100 counted.
                If PFlag(i) = 0 AndAlso ((Contat - 1) / Interv) = Int((Contat - 1) / Interv) Then PFlag(i) = 1
            Else
                Contat = 0
            End If
        Next

        DisegnaGrafica3D(BufferGraphic3D, False)

        Modificato = True

        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Writes the cloud as a NUV binary file. The file holds the Integer point count, then for each
    ''' point its x, y and z plus its colour as an ARGB Integer.
    ''' </summary>
    Private Sub SalvaNuvolaNuv(ByVal FileNUV As String)
        If IO.File.Exists(FileNUV) Then
            File.Delete(FileNUV)
        End If
        Dim PuntoVero As Co3D
        Dim i As Integer
        Dim TempPrec As Short

        Using Wr As BinaryWriter = New BinaryWriter(File.Open(FileNUV, FileMode.Create))
            Wr.Write(NNump)

            ProgBar.Value = 0
            ProgBar.Visible = True

            For i = 1 To NNump
                ' Progress runs up to 99. When NNump is 0 the loop body never runs, so the
                ' division is never evaluated.
                TempPrec = CShort(99 / NNump * i)
                If ProgBar.Value <> TempPrec Then
                    ProgBar.Value = TempPrec
                End If
                ' The stored coordinates are relative to OrigVista3D, so that origin is added back
                ' before writing.
                PuntoVero.x = Nxs(i) + OrigVista3DX
                PuntoVero.y = Nys(i) + OrigVista3DY
                PuntoVero.z = Nzs(i) + OrigVista3DZ
                Wr.Write(PuntoVero.x)
                Wr.Write(PuntoVero.y)
                Wr.Write(PuntoVero.z)
                Wr.Write(NcolorOrig(i).ToArgb)
            Next

            ProgBar.Value = 0
            ProgBar.Visible = False
        End Using
    End Sub
#End Region

    Private Sub UpdateCmdLabel(ByVal Istruz As String)
        Me.LblCmd.Visible = True
        Me.LblCmd.Text = Istruz
    End Sub
    ''' <summary>
    ''' Sets preset view angles in gon. Case 1 is a half turn of AngVert (200). Cases 2 to 5 use a
    ''' quarter turn (AngVert 100) with AngOriz 100, 300, 0 or 200. Cases 6 to 9 use an eighth turn
    ''' (AngVert 50) with diagonal AngOriz values. Any other Tipo keeps the current angles but still
    ''' redraws.
    ''' </summary>
    Private Sub PuntiVista3D(ByVal Tipo As Short)
        Select Case Tipo
            Case 0
                AngOriz = 0
                AngVert = 0
            Case 1
                AngOriz = 0
                AngVert = 200
            Case 2
                AngOriz = 100
                AngVert = 100
            Case 3
                AngOriz = 300
                AngVert = 100
            Case 4
                AngOriz = 0
                AngVert = 100
            Case 5
                AngOriz = 200
                AngVert = 100
            Case 6
                AngOriz = 250
                AngVert = 50
            Case 7
                AngOriz = 150
                AngVert = 50
            Case 8
                AngOriz = 50
                AngVert = 50
            Case 9
                AngOriz = 350
                AngVert = 50
        End Select
        ' NewProiez is set before the redraw so that DisegnaGrafica3D works with the new angles.
        NewProiez = True
        DisegnaGrafica3D(BufferGraphic3D, False)
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub


End Class
