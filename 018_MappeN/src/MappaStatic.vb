Imports System.Drawing.Imaging
Imports GMap.NET
Imports GMap.NET.Projections
Imports GMap.NET.WindowsForms
Imports Language.Lingue.ModGlobalTranslate

''' <summary>
''' Static image of the area selected on a map (map.SelectedArea), rendered at a chosen zoom with
''' the map's provider and saved as PNG. On Salva: FileRas is the file, OrigLat/OrigLng the top-left
''' corner of the area (degrees), ScaleX/ScaleY the pixel size in metres (local mean radius, WGS84)
''' and AnnullaMappa False; Annulla or closing leaves AnnullaMappa True.
''' </summary>
Public Class MappaStatic

    Public AnnullaMappa As Boolean = True
    Public FileRas As String = ""
    Public ScaleX, ScaleY As Double
    Public OrigLat, OrigLng As Double

    Private Const MaxPixel As Double = 25000000.0
    Private ReadOnly Mappa As GMapControl
    Private ReadOnly Area As RectLatLng
    Private ReadOnly striLingua As String = ConfigLib.ConfigManager.GetSetting("Language", "ITA")

    Public Sub New(map As GMapControl)
        InitializeComponent()
        Mappa = map
        Area = map.SelectedArea
        Text = TradGlob.TraduciDaMemoria(Text)
        For Each c As Control In Controls
            If TypeOf c Is Button OrElse TypeOf c Is Label Then c.Text = TradGlob.TraduciDaMemoria(c.Text)
        Next
        BackColor = FrmMappeN.GetColorTheme(1)
        NumZoom.Minimum = Math.Max(0, map.MinZoom)
        NumZoom.Maximum = Math.Max(NumZoom.Minimum, map.MaxZoom)
        NumZoom.Value = Math.Min(Math.Max(CDec(Math.Round(map.Zoom)), NumZoom.Minimum), NumZoom.Maximum)
        TxtFile.Text = IO.Path.Combine(IO.Path.GetTempPath(), "mappa.png")
        MostraDimensioni()
    End Sub

    ''' <summary>Pixel corners of the area at zoom z.</summary>
    Private Sub AngoliPixel(z As Integer, ByRef x1 As Double, ByRef y1 As Double, ByRef w As Integer, ByRef h As Integer)
        Dim x2, y2 As Double
        MercatorProjection.FromLatLngToPixel(New PointLatLng(Area.Top, Area.Left), z, x1, y1)
        MercatorProjection.FromLatLngToPixel(New PointLatLng(Area.Bottom, Area.Right), z, x2, y2)
        w = CInt(Math.Max(1, Math.Round(x2 - x1)))
        h = CInt(Math.Max(1, Math.Round(y2 - y1)))
    End Sub

    Private Sub MostraDimensioni()
        Dim x1, y1 As Double, w, h As Integer
        AngoliPixel(CInt(NumZoom.Value), x1, y1, w, h)
        LblDim.Text = w & " x " & h & " pixel"
    End Sub

    Private Sub NumZoom_ValueChanged(sender As Object, e As EventArgs) Handles NumZoom.ValueChanged
        MostraDimensioni()
    End Sub

    Private Sub BtnSfoglia_Click(sender As Object, e As EventArgs) Handles BtnSfoglia.Click
        Using sfd As New SaveFileDialog With {.Filter = "PNG (*.png)|*.png", .FileName = TxtFile.Text}
            If sfd.ShowDialog(Me) = DialogResult.OK Then TxtFile.Text = sfd.FileName
        End Using
    End Sub

    Private Sub BtnSalva_Click(sender As Object, e As EventArgs) Handles BtnSalva.Click
        Dim z As Integer = CInt(NumZoom.Value)
        Dim x1, y1 As Double, w, h As Integer
        AngoliPixel(z, x1, y1, w, h)
        If CDbl(w) * h > MaxPixel Then
            MessageBox.Show(TradGlob.Traduci("Area troppo grande per lo zoom scelto", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' A control of exactly the area's size, centred on it, draws the image.
        Using tmp As New GMapControl With {.MapProvider = Mappa.MapProvider, .EmptyTileColor = Mappa.EmptyTileColor,
                                           .MinZoom = 0, .MaxZoom = 30, .Size = New Size(w, h)}
            tmp.Zoom = z
            tmp.Position = MercatorProjection.FromPixelToLatLng(x1 + w / 2.0, y1 + h / 2.0, z)
            Try
                Using img = tmp.ToImage()
                    img.Save(TxtFile.Text, ImageFormat.Png)
                End Using
            Catch ex As Exception
                MessageBox.Show(TradGlob.Traduci("Impossibile salvare il file : ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End Try
        End Using
        ' Sizes in metres as FrmMappeN.InfoArea computes them, at the mean latitude.
        Dim latM As Double = (Area.Top + Area.Bottom) / 2 * Math.PI / 180
        Dim R As Double = New CalcGPS("").RaggioSferaLoc(latM, 3)
        ScaleX = Math.Cos(latM) * Area.WidthLng * Math.PI / 180 * R / w
        ScaleY = Area.HeightLat * Math.PI / 180 * R / h
        OrigLat = Area.Top
        OrigLng = Area.Left
        FileRas = TxtFile.Text
        AnnullaMappa = False
        Close()
    End Sub

    Private Sub BtnAnnulla_Click(sender As Object, e As EventArgs) Handles BtnAnnulla.Click
        AnnullaMappa = True
        Close()
    End Sub

End Class
