' Samples Google Earth's terrain through its COM automation interface over the current view,
' turning a regular grid of normalized screen positions into latitude, longitude and altitude. The
' results go into the public grids for the caller. The view's four corners are then outlined as a
' red KML line in Google Earth. BtnCalcDTM runs the sampling; BtnInter raises a flag that the
' sampling loop polls between points. The form is hidden rather than closed, so the caller reads
' the grids and Annulla afterwards. On load, the form waits for Google Earth and moves to its
' render window's top-left corner.
Imports EARTHLib

Public Class frm_DtmGoog
    ''' <summary>
    ''' Latitudes in radians, filled by GeneraDTM from index 1 upward; row 0 and column 0 are
    ''' allocated but never written, so they stay 0.
    ''' </summary>
    Public LatGrid(,) As Double
    Public LongGrid(,) As Double
    ''' <summary>
    ''' Altitudes exactly as Google Earth returns them, with no unit conversion.
    ''' </summary>
    Public AltitGrid(,) As Double
    ''' <summary>
    ''' False after a completed sampling run, True when the user pressed BtnClose.
    ''' </summary>
    Public Property Annulla As Boolean
    Private GEapp As EARTHLib.ApplicationGE
    Private GoogleAvviato As Boolean
    ''' <summary>
    ''' Set by BtnInter_Click and checked after every sampled point, which is possible only because
    ''' the loop pumps messages.
    ''' </summary>
    Private Inter As Boolean
    ''' <summary>
    ''' Rectangle is filled from the Win32 RECT layout (left, top, right, bottom), so only X and Y
    ''' hold the real left and top; Width and Height would hold right and bottom.
    ''' </summary>
    Declare Function GetWindowRectangle Lib "user32.dll" Alias "GetWindowRect" (ByVal Handle As IntPtr, ByRef Rectangle As Rectangle) As Boolean

    ''' <summary>
    ''' Reads the terrain points under the four render-window corners, from (-1,-1) through (-1,1),
    ''' (1,1) and (1,-1) in normalized screen coordinates. It returns True even when Google Earth is
    ''' not ready, in which case the outputs keep their incoming values.
    ''' </summary>
    Private Function CalcolaLimitiRiquadro(ByRef Lat1 As Double, ByRef Lon1 As Double, ByRef Lat2 As Double, ByRef Lon2 As Double, ByRef Lat3 As Double, ByRef Lon3 As Double, ByRef Lat4 As Double, ByRef Lon4 As Double) As Boolean
        'calcola le coordinate dei limiti della mappa al livello attuale
        Dim xl As Double
        Dim yl As Double
        Try
            If GEapp.IsInitialized Then
                xl = -1
                yl = -1
                Lat1 = GEapp.GetPointOnTerrainFromScreenCoords(xl, yl).Latitude
                Lon1 = GEapp.GetPointOnTerrainFromScreenCoords(xl, yl).Longitude
                xl = -1
                yl = 1
                Lat2 = GEapp.GetPointOnTerrainFromScreenCoords(xl, yl).Latitude
                Lon2 = GEapp.GetPointOnTerrainFromScreenCoords(xl, yl).Longitude
                xl = 1
                yl = 1
                Lat3 = GEapp.GetPointOnTerrainFromScreenCoords(xl, yl).Latitude
                Lon3 = GEapp.GetPointOnTerrainFromScreenCoords(xl, yl).Longitude
                xl = 1
                yl = -1
                Lat4 = GEapp.GetPointOnTerrainFromScreenCoords(xl, yl).Latitude
                Lon4 = GEapp.GetPointOnTerrainFromScreenCoords(xl, yl).Longitude
            Else
                MessageBox.Show("Attendere l'avvio completo di Google Earth", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show("Impossibile leggere le coordinate" + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Needs Google Earth to be initialized, and reads the corners before the grid. Every exit
    ''' releases GEapp; only the successful path clears Annulla and hides the form.
    ''' </summary>
    Private Sub GeneraDTM()
        Dim xm As Double
        Dim lp As Double
        Dim LattElps As Double
        Dim LongElps As Double
        Dim AltElps As Double
        Dim i As Integer
        Dim j As Integer
        Dim Mq1 As Integer
        Dim Mq2 As Integer

        ' CalcolaLimitiRiquadro uses GEapp, so the instance must exist before that call.
        GEapp = New ApplicationGE

        Dim LatGrid1 As Double
        Dim LongGrid1 As Double
        Dim LatGrid2 As Double
        Dim LongGrid2 As Double
        Dim LatGrid3 As Double
        Dim LongGrid3 As Double
        Dim LatGrid4 As Double
        Dim LongGrid4 As Double
        If CalcolaLimitiRiquadro(LatGrid1, LongGrid1, LatGrid2, LongGrid2, LatGrid3, LongGrid3, LatGrid4, LongGrid4) Then

            Try

                If GEapp.IsInitialized Then
                    AvviaCalcolo()
                    Mq1 = 36 'numero colonne
                    Mq2 = 46 'numero righe
                    ' ReDim bounds are upper indices, so the arrays are 37 by 47 while the loops
                    ' fill indices 1..36 and 1..46.
                    ReDim LatGrid(Mq1, Mq2)
                    ReDim LongGrid(Mq1, Mq2)
                    ReDim AltitGrid(Mq1, Mq2)
                    ' The outer loop raises the bar to 36 at most, so it stops one short of this
                    ' maximum.
                    ProgBar.Maximum = Mq1 + 1
                    ProgBar.Value = 0
                    Inter = False
                    i = 0
                    j = 0
                    ' 2/35 ≈ 0.0571, which gives 36 values of lp from -1 to 1; the inner step of
                    ' 2/45 ≈ 0.0444 gives 46 values of xm.
                    Dim incrv As Double = 2 / (Mq1 - 1)
                    ' The limit is slightly above 1 so that rounding in the accumulated step
                    ' cannot skip the final value of 1.
                    For lp = -1 To 1.000001 Step incrv
                        i = i + 1
                        ProgBar.Value = i
                        j = 0
                        Dim incrh As Double = 2 / (Mq2 - 1)
                        For xm = -1 To 1.000001 Step incrh
                            j = j + 1
                            ' The first grid index follows the vertical screen coordinate lp and
                            ' the second the horizontal xm; each value is fetched by its own call.
                            LattElps = GEapp.GetPointOnTerrainFromScreenCoords(xm, lp).Latitude
                            LongElps = GEapp.GetPointOnTerrainFromScreenCoords(xm, lp).Longitude
                            AltElps = GEapp.GetPointOnTerrainFromScreenCoords(xm, lp).Altitude
                            LatGrid(i, j) = LattElps * Math.PI / 180
                            LongGrid(i, j) = LongElps * Math.PI / 180
                            AltitGrid(i, j) = AltElps
                            ' Lets the progress bar repaint and BtnInter's click be handled while
                            ' the loop is still running.
                            Application.DoEvents()
                            If Inter = True Then
                                Inter = False
                                MessageBox.Show("Calcolo interrotto. Provare a riavviare Google Earth.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                InterrompiCalcolo()
                                Exit Sub
                            End If
                        Next
                    Next
                Else
                    MessageBox.Show("Attendere l'avvio completo di Google Earth", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    GEapp = Nothing
                    Exit Sub
                End If

                Dim AltQuota As Single
                Dim KmlData As String
                AltQuota = 0
                KmlData = "<Document>" & vbCrLf
                KmlData += "<name>Limiti DTM</name>" & vbCrLf
                KmlData += "    <Style id=""color1"">" & vbCrLf
                KmlData += "       <LineStyle>" & vbCrLf
                KmlData += "         <color>FF0000FF</color>" & vbCrLf
                KmlData += "         <width>2</width>" & vbCrLf
                KmlData += "       </LineStyle>" & vbCrLf
                KmlData += "       <PolyStyle>" & vbCrLf
                KmlData += "         <color>FF0000FF</color>" & vbCrLf
                KmlData += "         <colorMode>normal</colorMode>" & vbCrLf
                KmlData += "         <fill>1</fill>" & vbCrLf
                KmlData += "         <outline>1</outline>" & vbCrLf
                KmlData += "       </PolyStyle>" & vbCrLf
                KmlData += "    </Style>" & vbCrLf
                KmlData += "    <Placemark>" & vbCrLf
                KmlData += "      <name>limiti DTM</name>" & vbCrLf
                KmlData += "      <styleUrl>#color1</styleUrl>" & vbCrLf
                KmlData += "      <LineString>" & vbCrLf
                KmlData += "        <altitudeMode>clampToGround</altitudeMode>" & vbCrLf
                KmlData += "        <coordinates>" & vbCrLf
                ' KML wants longitude,latitude,altitude. The commas in the decimal separator are
                ' replaced so that a decimal-comma culture still writes a dot. The corners stay in
                ' degrees, unlike the grids.
                KmlData += "          " &
                LongGrid1.ToString.Trim.Replace(",", ".") & "," &
                LatGrid1.ToString.Trim.Replace(",", ".") & "," &
                AltQuota.ToString.Trim.Replace(",", ".") & vbCrLf
                KmlData += "          " &
                LongGrid2.ToString.Trim.Replace(",", ".") & "," &
                LatGrid2.ToString.Trim.Replace(",", ".") & "," &
                AltQuota.ToString.Trim.Replace(",", ".") & vbCrLf
                KmlData += "          " &
                LongGrid3.ToString.Trim.Replace(",", ".") & "," &
                LatGrid3.ToString.Trim.Replace(",", ".") & "," &
                AltQuota.ToString.Trim.Replace(",", ".") & vbCrLf
                KmlData += "          " &
                LongGrid4.ToString.Trim.Replace(",", ".") & "," &
                LatGrid4.ToString.Trim.Replace(",", ".") & "," &
                AltQuota.ToString.Trim.Replace(",", ".") & vbCrLf
                ' Repeating the first corner closes the outline into a ring.
                KmlData += "          " &
                LongGrid1.ToString.Trim.Replace(",", ".") & "," &
                LatGrid1.ToString.Trim.Replace(",", ".") & "," &
                AltQuota.ToString.Trim.Replace(",", ".") & vbCrLf
                KmlData += "        </coordinates>" & vbCrLf
                KmlData += "      </LineString>" & vbCrLf
                KmlData += "    </Placemark>" & vbCrLf
                KmlData += "</Document>"
                ' The colour FF0000FF is KML's aabbggrr form, which is opaque red; clampToGround
                ' draws the zero altitudes on the terrain.
                GEapp.LoadKmlData(KmlData)
            Catch ex As Exception
                MessageBox.Show("Impossibile leggere le coordinate" + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                InterrompiCalcolo()
                GEapp = Nothing
                Exit Sub
            End Try
            GEapp = Nothing
            Me.Annulla = False
            Me.Hide()
        End If
    End Sub


    ''' <summary>
    ''' Locks out a second start and closing during a run, and exposes the interrupt button.
    ''' </summary>
    Private Sub AvviaCalcolo()
        BtnCalcDTM.Enabled = False
        BtnClose.Enabled = False
        BtnInter.Visible = True
    End Sub

    Private Sub InterrompiCalcolo()
        BtnCalcDTM.Enabled = True
        BtnClose.Enabled = True
        BtnInter.Visible = False
    End Sub

    Private Sub frm_DtmGoog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim GERectangle As New Rectangle()
        Const Max_Timeout As Integer = 250

        Dim iTimeout As Integer
        Dim FrmBorderW As Int16
        Dim FrmBarraTitolo As Int16
        FrmBorderW = Me.Width - Me.ClientRectangle.Width
        FrmBarraTitolo = Me.Height - Me.ClientRectangle.Height
        ' Sizes the form so its client area ends 6 pixels past BtnCalcDTM's right and bottom
        ' edges; the added border and title-bar sizes are measured as outer size minus client
        ' size.
        Me.Width = BtnCalcDTM.Left + BtnCalcDTM.Width + FrmBorderW + 6
        Me.Height = BtnCalcDTM.Top + BtnCalcDTM.Height + FrmBarraTitolo + 6
        Try
            GEapp = New EARTHLib.ApplicationGE
            ' Polls every 100 ms for up to 251 attempts, about 25 seconds, before giving up. In
            ' that case, as with any exception here, the form keeps its default position.
            Do
                If GEapp.IsInitialized Then
                    GetWindowRectangle(GEapp.GetRenderHwnd, GERectangle)
                    Me.Left = GERectangle.X
                    Me.Top = GERectangle.Y
                    Exit Do
                Else
                    Threading.Thread.Sleep(100)
                    Application.DoEvents()
                    iTimeout += 1
                    If iTimeout > Max_Timeout Then
                        Exit Do
                    End If
                End If
            Loop
            ' The instance only served to place the form; GeneraDTM creates a fresh one for each
            ' run.
            GEapp = Nothing
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BtnInter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnInter.Click
        Inter = True
    End Sub

    Private Sub BtnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.Click
        Annulla = True
        Me.Hide()
    End Sub

    Private Sub BtnCalcDTM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCalcDTM.Click
        GeneraDTM()
    End Sub

    Private Sub frm_DtmGoog_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim Sfondo As New SolidBrush(Color.White)
        ' Paints a 60-pixel white header band, gives LblCentro the same background so it blends
        ' in, and draws the 48×48 icon at (10,4).
        e.Graphics.FillRectangle(Sfondo, 0, 0, Me.ClientRectangle.Width, 60)
        LblCentro.BackColor = Sfondo.Color
        e.Graphics.DrawImage(My.Resources.dtm_goog_48, 10, 4, 48, 48)
        Sfondo.Dispose()
    End Sub

End Class
