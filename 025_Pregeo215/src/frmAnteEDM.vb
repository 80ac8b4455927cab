' Previews an EMP map-extract file by reading it line by line, drawing its shapes to a 500-pixel
' square bitmap, and listing its owner and parcel details in a label. Type "8" records fill a
' table of named points, type "7" records build drawing elements whose vertices are looked up by
' name in that table, and type "6" records add text. The parse stops at the "ESTRATTO DI MAPPA
' AGGIORNATO" record. The drawing pass then finds the elements' extent, scales it to fit, and
' paints the bitmap. Every Paint event re-reads the file and redraws it, so FileEMP must be set
' before the form is shown.
Imports System.IO

Public Class frmAnteEDM

    ''' <summary>
    ''' Path of the EMP file to preview. Load shows it in the label, and each Paint re-opens it.
    ''' </summary>
    Public FileEMP As String
    ''' <summary>
    ''' Set after the first missing-coordinates warning, so the message box appears only once even
    ''' though every repaint parses the file again.
    ''' </summary>
    Private AvvisoNoCoord As Boolean
    ''' <summary>
    ''' Named point from a type "8" record. Lookups match NomePto exactly against vertex fields of
    ''' type "7" records.
    ''' </summary>
    Private Structure PtoEdm
        Dim X As Double
        Dim Y As Double
        Dim NomePto As String
    End Structure

    Private Structure co2d
        Dim X As Double
        Dim Y As Double
    End Structure
    ''' <summary>
    ''' One drawing element. The vertex array starts at index 1, with slot 0 left empty. rot holds
    ''' the upper bound of vertex, which is the number of matched vertices, and the drawing code
    ''' uses it as that count. d1 to d4 keep a line's first and last vertex.
    ''' </summary>
    Private Structure dis
        Dim tipo As Short   '8 linee  /20 particella /21 piano quotato /22 testo
        Dim d1 As Double
        Dim d2 As Double
        Dim d3 As Double
        Dim d4 As Double
        Dim d5 As Double
        Dim rot As Integer
        Dim vertex() As co2d
        Dim NumPart As String
    End Structure

    Private Sub DisegnaAnteprimaEDM()
        ' Slot 0 of both arrays stays unused. NC counts the points stored from index 1, and
        ' elements start at index 1.
        Dim ArrayCB(0) As PtoEdm
        Dim ArrayEL(0) As dis
        Dim stringa As String
        Dim NC As Integer
        Dim NumE As Short
        Dim IndEl As Integer
        Dim InfoStr As String = ""

        Dim LeggiEDM As New System.IO.StreamReader(FileEMP, System.Text.Encoding.Default)

        Try
            Do While Not LeggiEDM.EndOfStream
                stringa = LeggiEDM.ReadLine
                NumE = estrai("|", stringa)
                ' After estrai splits the line on "|", field 0 is the record type and NumE is used
                ' as the field count.
                Select Case StrEstr(0)
                    Case "8" 'estratto di mappa digitale
                        NC += 1
                        ReDim Preserve ArrayCB(NC)
                        ArrayCB(NC).X = Val(StrEstr(3))
                        ' The point's X comes from field 3 and its Y from field 2.
                        ArrayCB(NC).Y = Val(StrEstr(2))
                        ArrayCB(NC).NomePto = StrEstr(1)


                    Case "7"
                        ' A type "7" record before any type "8" record means no point names can
                        ' resolve. Parsing stops and nothing is drawn.
                        If NC = 0 Then
                            If Not AvvisoNoCoord Then
                                AvvisoNoCoord = True
                                MessageBox.Show("Il file EMP non è valido in quanto non contiene nessuna coordinata", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                            LeggiEDM.Close()
                            LeggiEDM.Dispose()
                            Exit Sub
                        End If
                        If NumE > 3 Then
                            ' A positive field 1 starts a new element. Zero appends the record's
                            ' vertices to the most recent element, so one shape can span several
                            ' lines. Negative values are ignored.
                            Select Case CInt(Val(StrEstr(1)))
                                Case Is > 0 ' disegno
                                    IndEl = UBound(ArrayEL)
                                    IndEl += 1
                                    ReDim Preserve ArrayEL(IndEl)
                                    ReDim ArrayEL(IndEl).vertex(0)
                                    TrovaTipo(ArrayEL(IndEl), NumE)
                                    MemorizzaCoord(ArrayEL(IndEl), ArrayCB, NC, NumE)

                                    ' The endpoints are recalculated after each continuation
                                    ' record, so d3 and d4 always hold the current last vertex.
                                    If ArrayEL(IndEl).tipo = 8 And UBound(ArrayEL(IndEl).vertex) > 0 Then 'estremi
                                        ArrayEL(IndEl).d1 = ArrayEL(IndEl).vertex(1).X
                                        ArrayEL(IndEl).d2 = ArrayEL(IndEl).vertex(1).Y
                                        ArrayEL(IndEl).d3 = ArrayEL(IndEl).vertex(UBound(ArrayEL(IndEl).vertex)).X
                                        ArrayEL(IndEl).d4 = ArrayEL(IndEl).vertex(UBound(ArrayEL(IndEl).vertex)).Y
                                    End If

                                Case 0
                                    MemorizzaCoord(ArrayEL(IndEl), ArrayCB, NC, NumE)
                                    ' Same endpoint update as for a new element, since this record
                                    ' may have extended the line.
                                    If ArrayEL(IndEl).tipo = 8 And UBound(ArrayEL(IndEl).vertex) > 0 Then 'estremi
                                        ArrayEL(IndEl).d1 = ArrayEL(IndEl).vertex(1).X
                                        ArrayEL(IndEl).d2 = ArrayEL(IndEl).vertex(1).Y
                                        ArrayEL(IndEl).d3 = ArrayEL(IndEl).vertex(UBound(ArrayEL(IndEl).vertex)).X
                                        ArrayEL(IndEl).d4 = ArrayEL(IndEl).vertex(UBound(ArrayEL(IndEl).vertex)).Y
                                    End If
                            End Select

                        End If

                    Case "6" ' info ditta,part.,.....

                        If StrEstr(1) = "DITTA" Then
                            InfoStr &= "Ditta " & StrEstr(2) & ControlChars.CrLf
                            ' Only the text before the first comma of field 3 is kept. For
                            ' example, "A,B" adds "A".
                            If StrEstr(3).IndexOf(",") >= 0 Then
                                InfoStr &= StrEstr(3).Substring(0, StrEstr(3).IndexOf(",")) & ControlChars.CrLf
                            Else
                                InfoStr &= StrEstr(3) & ControlChars.CrLf
                            End If

                        End If

                        If StrEstr(1) = "PARTICELLA" Then
                            InfoStr &= "Particella " & StrEstr(2) & ControlChars.CrLf
                            ' Adds field 4 trimmed, then " - ", then field 3.
                            InfoStr &= StrEstr(4).Trim & " - " & StrEstr(3) & ControlChars.CrLf
                        End If

                        If StrEstr(1) = "ESTRATTO DI MAPPA AGGIORNATO" Then
                            ' Records after this marker are never read, so only the part of the
                            ' file before it is previewed.
                            Exit Do
                        End If

                End Select
            Loop
        Catch ex As Exception
            ' After an error the reader is still closed below, and whatever elements and text were
            ' collected so far are drawn.
            MessageBox.Show("Errore inaspettato in fase di anterpima dell'EDM " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        LeggiEDM.Close()
        LeggiEDM.Dispose()

        DisegnaEstrattoGrafica(ArrayEL)
        LblInfoEDM.Text = InfoStr

    End Sub

    ''' <summary>
    ''' Classifies an element from its fields 2 to NumE-1. Any field ending in "L" makes it a line
    ''' (type 8). Otherwise the leading fields ending in "%" or "*" are skipped, and the suffix of
    ''' the field one position past the first non-matching field chooses the type. For example, with
    ''' fields "7","1","A%","B%","X","Y+" the scan stops at "X" (i=5), and StrEstr(5)="Y+" gives
    ''' type 21.
    ''' </summary>
    Private Sub TrovaTipo(ByRef ElemDis As dis, ByVal NumE As Short)
        Dim i As Short

        For i = 3 To NumE
            If StrEstr(i - 1).EndsWith("L") Then
                ElemDis.tipo = 8
                ElemDis.d5 = 0
                ElemDis.NumPart = ""
                Exit Sub
            End If
        Next

        For i = 3 To NumE ' singolo box ex.279%
            If Not (StrEstr(i - 1).EndsWith("%") Or StrEstr(i - 1).EndsWith("*")) Then
                Exit For
            End If
        Next

        If StrEstr(i).EndsWith("+") Then    'Fiume
            ElemDis.tipo = 21
            ElemDis.NumPart = ""
        ElseIf StrEstr(i).EndsWith("-") Then 'Ferrovia
            ElemDis.tipo = 22
            ElemDis.NumPart = ""
        Else 'particelle ed altro .....
            ElemDis.tipo = 20
            ' Type 20 labels use field NumE-3 with any "+" or "-" removed.
            ElemDis.NumPart = StrEstr(NumE - 3).Replace("+", "").Replace("-", "")
        End If

    End Sub

    ''' <summary>
    ''' Appends a vertex for each field ending in "%", "*" or "L" whose text exactly matches a
    ''' stored point name, using a linear search. Names with no match are silently skipped. ElCoord
    ''' continues from the element's current upper bound, so continuation records extend the
    ''' existing vertex list.
    ''' </summary>
    Private Sub MemorizzaCoord(ByRef ElemDis As dis, ByRef ArrayCoord() As PtoEdm, ByRef NumCoord As Integer, ByVal NumE As Short)
        Dim i As Short
        Dim ElCoord As Integer = ElemDis.vertex.GetUpperBound(0)
        Dim j As Integer


        For i = 3 To NumE
            If StrEstr(i - 1).EndsWith("%") Or StrEstr(i - 1).EndsWith("*") Or StrEstr(i - 1).EndsWith("L") Then
                For j = 1 To NumCoord
                    If StrEstr(i - 1) = ArrayCoord(j).NomePto Then
                        ElCoord += 1
                        ReDim Preserve ElemDis.vertex(ElCoord)
                        ElemDis.vertex(ElCoord).X = ArrayCoord(j).X
                        ElemDis.vertex(ElCoord).Y = ArrayCoord(j).Y
                        ' Keeps rot equal to the vertex count after each append. The drawing pass
                        ' relies on this.
                        ElemDis.rot = ElCoord
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

    Private Sub DisegnaEstrattoGrafica(ByVal ElemDis() As dis)
        Dim f As Font = New Font("Arial", 10, FontStyle.Regular)
        Dim K As Integer, i As Integer

        Dim MaxCX As Single, MaxCY As Single, Minx As Single, Miny As Single

        Dim XModello As Single, YModello As Single
        ' The drawing keeps a 4-pixel margin on each side, hence Wcanv - 8.
        Dim Wcanv As Single = 500 ' larghezza imagine / viewport
        Dim PtoLinea1 As PointF()

        Dim pVert As PointF
        Dim gForm As Graphics = Me.CreateGraphics
        Dim bmap As New Bitmap(Wcanv, Wcanv, gForm)
        Dim GraphBmap As Graphics = Graphics.FromImage(bmap)
        Try

        GraphBmap.Clear(Color.White)


        Call TrovaEstensioni(MaxCX, MaxCY, Minx, Miny, ElemDis)
        Dim Ftrasf As Single, XFinale As Single, YFinale As Single
        ' Picks the smaller of the two scale factors, so the larger extent fills the square while
        ' keeping proportions. For example, an X range of 246 and a Y range of 492 give ratios 2
        ' and 1, so Ftrasf = 1.
        If ((Wcanv - 8) / (MaxCX - Minx)) >= ((Wcanv - 8) / (MaxCY - Miny)) Then
            Ftrasf = (Wcanv - 8) / (MaxCY - Miny)
        Else
            Ftrasf = (Wcanv - 8) / (MaxCX - Minx)
        End If
        ' With these offsets a pixel is (X-Minx)*Ftrasf+4. Y is flipped so north is up: with the Y
        ' range of 492 above, Miny maps to 496 and Maxy maps to 4.
        XFinale = Minx * Ftrasf - 4
        YFinale = Miny * Ftrasf - 4

        For K = 1 To ElemDis.GetUpperBound(0)
            ' Elements with fewer than two vertices are skipped, because DrawLines needs at least
            ' two points.
            If ElemDis(K).rot < 2 Then Continue For

            Select Case ElemDis(K).tipo
                Case 20, 22 ' disegn vertici e testo
                    ReDim PtoLinea1(ElemDis(K).rot - 1)   ' *** ridefinire ogni volta ***
                    pVert.X = 0 : pVert.Y = 0
                    For i = 1 To ElemDis(K).rot

                        XModello = ElemDis(K).vertex(i).X * Ftrasf - XFinale
                        YModello = Wcanv - ((ElemDis(K).vertex(i).Y * Ftrasf) - YFinale)
                        PtoLinea1(i - 1).X = XModello
                        PtoLinea1(i - 1).Y = YModello
                        pVert.X += XModello
                        pVert.Y += YModello


                    Next
                    GraphBmap.DrawLines(Pens.DarkGreen, PtoLinea1)
                    ' The label position is the average of the vertex pixel positions, used as the
                    ' text's top-left corner.
                    pVert.X = pVert.X / ElemDis(K).rot
                    pVert.Y = pVert.Y / ElemDis(K).rot
                    If ElemDis(K).tipo = 20 Then
                        GraphBmap.DrawString(ElemDis(K).NumPart, f, Brushes.Black, pVert)
                    End If
                Case 21
                    ReDim PtoLinea1(ElemDis(K).rot - 1)
                    For i = 1 To ElemDis(K).rot
                        XModello = ElemDis(K).vertex(i).X * Ftrasf - XFinale
                        YModello = Wcanv - (ElemDis(K).vertex(i).Y * Ftrasf - YFinale)
                        PtoLinea1(i - 1).X = XModello
                        PtoLinea1(i - 1).Y = YModello
                    Next
                    ' FillPolygon closes the shape implicitly. The DrawLines outline is closed
                    ' only if the last vertex repeats the first.
                    GraphBmap.FillPolygon(Brushes.Orange, PtoLinea1)
                    GraphBmap.DrawLines(Pens.Black, PtoLinea1)
                Case 8
                    ReDim PtoLinea1(ElemDis(K).rot - 1)
                    For i = 1 To ElemDis(K).rot
                        XModello = ElemDis(K).vertex(i).X * Ftrasf - XFinale
                        YModello = Wcanv - (ElemDis(K).vertex(i).Y * Ftrasf - YFinale)
                        PtoLinea1(i - 1).X = XModello
                        PtoLinea1(i - 1).Y = YModello
                    Next
                    GraphBmap.DrawLines(Pens.Black, PtoLinea1)
            End Select
        Next

        PtoLinea1 = Nothing
        ' The finished bitmap is copied to the form at (10,65), inside the border that Paint draws
        ' afterwards.
        gForm.DrawImage(bmap, 10, 65)
        Finally
            bmap.Dispose()
            GraphBmap.Dispose()
            f.Dispose()
            gForm.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Scans every stored vertex for the bounding box, starting from ±9·10^8 sentinels.
    ''' </summary>
    Private Sub TrovaEstensioni(ByRef MaxCX As Single, ByRef MaxCY As Single, ByRef MinCX As Single, ByRef MinCY As Single, ByVal ElemDis() As dis)

        Dim cc, i As Integer

        MaxCY = -9 * 10 ^ 8
        MaxCX = -9 * 10 ^ 8
        MinCY = 9 * 10 ^ 8
        MinCX = 9 * 10 ^ 8
        'Trova le coordinate maggiori e minori
        For cc = 1 To ElemDis.GetUpperBound(0)
            For i = 1 To ElemDis(cc).rot
                ' *** test su X *** 
                If ElemDis(cc).vertex(i).X > MaxCX Then MaxCX = ElemDis(cc).vertex(i).X
                If ElemDis(cc).vertex(i).X < MinCX Then MinCX = ElemDis(cc).vertex(i).X
                ' *** test su Y ***
                If ElemDis(cc).vertex(i).Y > MaxCY Then MaxCY = ElemDis(cc).vertex(i).Y
                If ElemDis(cc).vertex(i).Y < MinCY Then MinCY = ElemDis(cc).vertex(i).Y
            Next i
        Next cc


        ' A sentinel that was never replaced means there were no vertices, so that bound falls
        ' back to 0.
        If MaxCX = -9 * 10 ^ 8 Then MaxCX = 0
        If MaxCY = -9 * 10 ^ 8 Then MaxCY = 0
        If MinCX = 9 * 10 ^ 8 Then MinCX = 0
        If MinCY = 9 * 10 ^ 8 Then MinCY = 0

        ' Controlli per evitare la divisione per zero 
        If MaxCY = MinCY Then
            ' For example, if every vertex has Y=100, the Y range becomes 90 to 110, so the scale
            ' divisor is 20.
            MaxCY += 10
            MinCY += -10
        End If
        If MaxCX = MinCX Then
            MaxCX += 10
            MinCX += -10
        End If

    End Sub


    Private Sub frmAnteEDM_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' Draws a 60-pixel header band in theme colour 2, restyles the instruction label to match,
        ' then draws the icon.
        Dim brush As New SolidBrush(GetColorTheme(2))
        Dim gf As Graphics = Me.CreateGraphics
        gf.FillRectangle(brush, 0, 0, Me.ClientRectangle.Width, 60)
        lbl_istruz.BackColor = brush.Color
        lbl_istruz.ForeColor = GetColorTheme(4)
        gf.DrawImage(My.Resources.anteprima_48, 10, 4, 48, 48)

        ' Re-reads and redraws the whole file on every paint.
        DisegnaAnteprimaEDM()
        gf.DrawRectangle(Pens.DarkGray, 10, 65, 500, 500)

        brush.Dispose()
        'linea bordo
        Using PenB As New Pen(Color.DarkGray, 1)
            gf.DrawLine(PenB, 0, 0, Me.ClientRectangle.Width, 0)
        End Using
        gf.Dispose()

    End Sub

    Private Sub frmAnteEDM_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.BackColor = GetColorTheme(1)
        ' dimensioni

        Dim AddW As Short = Me.Width - Me.ClientRectangle.Width
        Dim AddH As Short = Me.Height - Me.ClientRectangle.Height
        Me.Width = btnClose.Left + btnClose.Width + AddW + 12
        Me.Height = btnClose.Top + btnClose.Height + AddH + 12
        lbl_istruz.Text = "File EMP visualizzato :" & ControlChars.CrLf & FileEMP

    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reads an "R,G,B" string from the VB registry settings (defaults are used if a key is
    ''' absent). The text before the first comma is R, the text between the first and last commas is
    ''' G, and the text after the last comma is B. For example, "47,57,71" gives G = Substring(3,
    ''' 5-2-1) = "57". Any parse failure, or a component outside 0 to 255, returns Gray. Codes other
    ''' than 1 to 4 give black.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Short) As System.Drawing.Color

        Dim R, G, B As Short
        Try
            Dim tmp As String

            Select Case TypeC
                Case 1
                    tmp = GetSetting("drasanexN", "temigraf", "ClrSfondoWin", "218,222,230")
                Case 2
                    tmp = GetSetting("drasanexN", "temigraf", "ClrSfondoTb", "47,57,71")
                Case 3
                    tmp = GetSetting("drasanexN", "temigraf", "ClrSfondoLbl", "47,57,71")
                Case 4
                    tmp = GetSetting("drasanexN", "temigraf", "ClrTextLbl", "255,255,255")
                Case Else
                    tmp = "0,0,0"
            End Select

            tmp = tmp.Trim
            R = CInt(tmp.Substring(0, tmp.IndexOf(",")))
            G = CInt(tmp.Substring(tmp.IndexOf(",") + 1, tmp.LastIndexOf(",") - tmp.IndexOf(",") - 1))
            B = CInt(tmp.Substring(tmp.LastIndexOf(",") + 1))

            Return Color.FromArgb(R, G, B)
        Catch ex As Exception
            Return Color.Gray
        End Try

    End Function
End Class
