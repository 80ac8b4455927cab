' Holds the form's private record types for instruments, survey books, GPS and plain points, CAD
' entities and formats, and provides an MM3 XML export, three reload dialogs and interface
' translation. The export reads the comma-separated lines in ListOut and converts each line's
' fields 5 to 7 to geocentric coordinates through a CalcGPS instance. It then streams an indented
' XML tree in which the points nest inside a base element. Each reload routine opens a modal
' dialog, handing it ThpTempDir, the coordinate file in FileOut and mode 2, and disposes it when
' the dialog closes. The translation routines walk the control tree and the toolstrip item trees
' recursively, passing each visible text through TradGlob.TraduciDaMemoria.
Imports System.Xml
Imports NorbeRix
Imports Language.Lingue

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Serial link settings for an instrument: speed, data and stop bits, parity, line and file
    ''' delimiters, a format id and the three handshake options as separate flags.
    ''' </summary>
    Private Structure Strumento
        Dim Nome As String
        Dim Baud As Integer
        Dim BitDati As Short
        Dim BitStop As Single
        Dim Parity As String
        Dim EndRiga As String
        Dim StartFile As String
        Dim EndFile As String
        Dim idFormato As Short
        Dim DTR_DSR As Boolean
        Dim RTS_CTS As Boolean
        Dim Xon_Xoff As Boolean
    End Structure
    ''' <summary>
    ''' One station: its name, height and description are scalars, while the per-point values are
    ''' arrays, so several observed points hang off one station.
    ''' </summary>
    Private Structure LibrettoTPS
        Dim NomeStaz As String
        Dim HStaz As Single
        Dim DescrStaz As String
        Dim NomePtoRil() As String
        Dim AzimPtoRil() As Single
        Dim ZenPtoRil() As Single
        Dim DistPtoRil() As Single
        Dim HPrPtoRil() As Single
        Dim DescrPtoRil() As String
        Dim CodePtoRil() As String
    End Structure
    ''' <summary>
    ''' Alignment record: start and end point names and a correction angle, with distance and offset
    ''' arrays for the points along it.
    ''' </summary>
    Private Structure LibrettoAllin
        Dim PtoStart As String
        Dim PtoEnd As String
        Dim AngCorr As Single
        Dim DescrAllin As String
        Dim Strumentale As Boolean
        Dim NomePtoRil() As String
        Dim Distanza() As Single
        Dim Squadro() As Single
        Dim DescrPtoRil() As String
        Dim CodePtoRil() As String
    End Structure
    ''' <summary>
    ''' GPS session: base data and a geocentric position as scalars, then arrays for the per-point
    ''' baselines, antenna heights, precision and time values.
    ''' </summary>
    Private Structure LibrettoGPS
        Dim NomeStaz As String
        Dim HBase As Single
        Dim DescrStaz As String
        Dim Geocentriche As Co3D
        Dim DataInizio As String
        Dim OraInizio As String
        Dim DataFine As String
        Dim OraFine As String
        Dim Metodo As Short
        Dim Mono_Doppia As Boolean
        Dim NomePtoRil() As String
        Dim BaselinePtoRil() As Co3D
        Dim HAntenna() As Single
        Dim DescrPtoRil() As String
        Dim CodePtoRil() As String
        Dim Matrice() As String
        Dim Pdop() As Single
        Dim Gdop() As Single
        Dim Hprec() As Single
        Dim Vprec() As Single
        Dim NSat() As Short
        Dim Qual() As Short
        Dim DataRil() As String
        Dim OraRil() As String
    End Structure
    ''' <summary>
    ''' Unlike the session records, every value here is a scalar, so a set of points is an array of
    ''' this structure.
    ''' </summary>
    Private Structure LibrettoLatLong
        Dim NomePtoRil As String
        Dim LatPtoRil As Double
        Dim LongPtoRil As Double
        Dim HEllPtoRil As Single
        Dim HAnt As Single
        Dim DescrPtoRil As String
        Dim CodePtoRil As String
        Dim PDop As Single
        Dim GDop As Single
        Dim HPrec As Single
        Dim VPrec As Single
        Dim Matrice As String
        Dim NSat As Short
        Dim Qual As Short
        Dim DataRil As String
        Dim OraRil As String
    End Structure
    Private Structure LibrettoXYZ
        Dim NomePtoRil As String
        Dim PosPtoRil As Co3D
        Dim DescrPtoRil As String
        Dim CodePtoRil As String
    End Structure
    Private Structure LibrettoLivell
        Dim NomePtoStaz As String
        Dim NomePtoOss As String
        Dim HLivello As Single
        Dim Lettura As Single
    End Structure

    ''' <summary>
    ''' The export uses one of these as the receiving target of GeograficheToGeocentriche.
    ''' </summary>
    Private Structure Co3D
        Dim x As Double
        Dim y As Double
        Dim z As Double
    End Structure
    Private Structure Co2D
        Dim x As Double
        Dim y As Double
    End Structure

    Private Structure EntitaCAD
        Dim Tipo As Short
        Dim idEnt As String
        Dim Numv As Short
        Dim ListPoint As String()
        Dim Flag As Short
        Dim Stri As String
        Dim Layer As String
        Dim Colore As Short
        Dim TipoLinea As Short
        Dim Dato1, Dato2 As Single
        Dim LayerColor As Short
        Dim LayerTipoLin As Short
    End Structure

    Private Structure LibrettoInquadramenti
        Dim NomePto As String
        Dim PosPto As Co3D
        Dim DescrPto As String
    End Structure

    Private Structure Formati
        Dim NomeFormato As String
        Dim FileEsempio As String
        Dim Filter As String
        Dim id As Short
        Dim DirHelp As String
        Dim OpAgg1 As String
        Dim OpAgg2 As String
        Dim OpAgg3 As String
        Dim OpAgg4 As String
        Dim OpAgg5 As String
        Dim OpAgg6 As String
        Dim OpAgg7 As String
        Dim OpEsp As Short
        Dim Tipo As Short
        Dim ProceduraGuidata As Boolean
    End Structure

    ''' <summary>
    ''' Groups every record list of one measurement book, alongside seven numeric parameters and the
    ''' UTM zone, scale, translation, rotation and false origin fields.
    ''' </summary>
    Private Structure LibrettoMisureTot
        Dim Titolo As String
        Dim Annotazioni As String
        Dim LibGPS() As LibrettoGPS
        Dim LibStaz() As LibrettoTPS
        Dim LibAllin() As LibrettoAllin
        Dim LibLatLong() As LibrettoLatLong
        Dim LibXYZ() As LibrettoXYZ
        Dim LibLivell() As LibrettoLivell
        Dim Inquadramenti() As LibrettoInquadramenti
        Dim DataOra As String
        Dim TipoTrasfGPS As Short
        Dim Param1 As Double
        Dim Param2 As Double
        Dim Param3 As Double
        Dim Param4 As Double
        Dim Param5 As Double
        Dim Param6 As Double
        Dim Param7 As Double
        Dim FusoUTM As Short
        Dim RifGPS As Short
        Dim TipoAltiGPS As Short
        Dim OndulMedia As Single
        Dim FattScala As Double
        Dim Traslazione As Co3D
        Dim Rotazione As Double
        Dim FalsaOrigine As Co2D
    End Structure

    ''' <summary>
    ''' One point combining geographic coordinates, a local and a base position, variance-covariance
    ''' values as an array, precision figures and two id strings.
    ''' </summary>
    Private Structure PuntoGPS
        Dim Nome As String
        Dim Lat As Double
        Dim Lon As Double
        Dim H_Ell As Single
        Dim PosLoc As Co3D
        Dim Descr As String
        Dim Code As String
        Dim H_Ant As Single
        Dim MatrixVarCov() As Single
        Dim Reference As String
        Dim PosBase As Co3D
        Dim V_Prec As Single
        Dim H_Prec As Single
        Dim Pdop As Single
        Dim Gdop As Single
        Dim NSat As Short
        Dim Qual As Short
        Dim DateTime As String
        Dim TipoPunto As Short
        Dim PtoId1 As String
        Dim PtoId2 As String
        Dim DataRil As String
        Dim OraRil As String
        Dim Risorsa As String
    End Structure
    Private Structure PuntoTopo
        Dim nome As String
        Dim Pos As Co3D
        Dim Descriz As String
        Dim Code As String
    End Structure

    ''' <summary>
    ''' Writes the MM3 file at FileStrum from ListOut, where each line is split into eight
    ''' comma-separated fields. Field 0 is the name, 1 to 3 are written as east, north and
    ''' elevation, 4 is the description, and 5 to 7 go to the geocentric conversion. The first line
    ''' is read without a check, so ListOut needs at least one line. Returns True on both outcomes.
    ''' </summary>
    Private Function Esporta_TopconMM3(ByVal FileStrum As String) As Boolean
        '
        'Esportazione Geocentriche formato MM3 di Topcon
        '
        Dim i As Integer

        ' XmlTextWriter built from a path creates the file, replacing any existing one, and keeps
        ' it open until Close.
        Dim Out As New XmlTextWriter(FileStrum, System.Text.Encoding.UTF8)

        Dim strXY As String
        Dim Est, Nord, Quota As Double
        Dim Geoc3D As Co3D
        Dim sGps As New CalcGPS
        Dim NomeJob As String

        ' Commas and spaces become underscores, so the name is one token: "Job 1,A" gives
        ' "Job_1_A".
        NomeJob = TxtNomeJob.Text.Trim().Replace(",", "_").Replace(" ", "_")
        ' The test runs after Trim, so a name made only of spaces also gets the fixed default.
        If NomeJob = "" Then NomeJob = "Drasanex"

        'apriamo il documento
        Out.WriteStartDocument(True)
        ' Indentation only changes the layout; the elements are the same either way.
        Out.Formatting = Formatting.Indented
        Out.Indentation = 2

        ' root
        Out.WriteStartElement("MM3")
        'root->Applications
        Out.WriteStartElement("Application")
        ' Fixed attributes identifying the writing application; none of them depend on the data.
        Out.WriteAttributeString("name", "Drasanex")
        Out.WriteAttributeString("version", "8000003")
        Out.WriteAttributeString("manufacturer", "Marco Bianchi")
        Out.WriteAttributeString("manufacturerURL", "http://www.drasanex.example")
        Out.WriteFullEndElement()

        'JOB
        Out.WriteStartElement("Job")
        Out.WriteAttributeString("name", NomeJob)
        ' The job date is the clock at export time, as day-month-year separated by dashes.
        Out.WriteAttributeString("date", Format(Now, "dd-MM-yyyy"))

        ' The first line supplies the base: fields 5 to 7 give its position, and its name gets a
        ' "B_" prefix, so a first point "P1" yields base "B_P1".
        strXY = ListOut.Items(0).ToString
        estrai(",", strXY, 8)
        Est = Val(StrEstr(5))
        Nord = Val(StrEstr(6))
        Quota = Val(StrEstr(7))

        ' Val returns 0 for an empty or non-numeric field, so a first line without field 5 sends
        ' the whole export to the warning branch; only the first line is tested.
        If Val(StrEstr(5)) <> 0.0 Then
            ' Geoc3D receives the converted X, Y, Z through the last three arguments and is read
            ' right after.
            sGps.GeograficheToGeocentriche(Est, Nord, Quota, 3, Geoc3D.x, Geoc3D.y, Geoc3D.z)
            'Base
            Out.WriteStartElement("GpsBase")
            Out.WriteAttributeString("name", "B_" & StrEstr(0))
            ' Type and correction are constants, and start and end both take the same current
            ' time.
            Out.WriteAttributeString("type", "L2")
            Out.WriteAttributeString("start_date", Format(Now, "dd-MM-yyyy"))
            Out.WriteAttributeString("start_time", Format(Now, "hh:mm"))
            Out.WriteAttributeString("end_date", Format(Now, "dd-MM-yyyy"))
            Out.WriteAttributeString("end_time", Format(Now, "hh:mm"))
            Out.WriteAttributeString("correction", "RTK")
            Out.WriteStartElement("GeoCoords")
            Out.WriteAttributeString("cfx", MyOutFormat(Geoc3D.x, "0.000", 0))
            Out.WriteAttributeString("cfy", MyOutFormat(Geoc3D.y, "0.000", 0))
            Out.WriteAttributeString("cfz", MyOutFormat(Geoc3D.z, "0.000", 0))
            ' The base and every point are written with a zero antenna height.
            Out.WriteAttributeString("antenna_height", "0.000")
            Out.WriteFullEndElement()
            Out.WriteStartElement("GpsPnts")
            ' Index i - 1 walks all lines from the first, so the line that gave the base is also
            ' written as a point.
            For i = 1 To ListOut.Items.Count
                strXY = ListOut.Items(i - 1).ToString
                estrai(",", strXY, 8)
                ' An empty description becomes "nn", so the desc attribute is never empty.
                If StrEstr(4) = "" Then StrEstr(4) = "nn"
                Est = Val(StrEstr(5))
                Nord = Val(StrEstr(6))
                Quota = Val(StrEstr(7))
                sGps.GeograficheToGeocentriche(Est, Nord, Quota, 3, Geoc3D.x, Geoc3D.y, Geoc3D.z)
                Out.WriteStartElement("GpsPnt")
                Out.WriteAttributeString("name", StrEstr(0))
                Out.WriteAttributeString("desc", StrEstr(4))
                Out.WriteStartElement("GeoCoords")
                Out.WriteAttributeString("cfx", MyOutFormat(Geoc3D.x, "0.000", 0))
                Out.WriteAttributeString("cfy", MyOutFormat(Geoc3D.y, "0.000", 0))
                Out.WriteAttributeString("cfz", MyOutFormat(Geoc3D.z, "0.000", 0))
                Out.WriteAttributeString("antenna_height", "0.000")
                Out.WriteFullEndElement()
                ' Plane values are copied from the line unconverted: field 2 to north, 1 to east,
                ' 3 to elevation, each formatted with three decimals.
                Out.WriteStartElement("PlaniCoords")
                Out.WriteAttributeString("north", MyOutFormat(Val(StrEstr(2)), "0.000", 0))
                Out.WriteAttributeString("east", MyOutFormat(Val(StrEstr(1)), "0.000", 0))
                Out.WriteAttributeString("elevation", MyOutFormat(Val(StrEstr(3)), "0.000", 0))
                Out.WriteFullEndElement()
                ' Closes GpsPnt. The inner GeoCoords and PlaniCoords were already closed with
                ' WriteFullEndElement, which writes an explicit end tag instead of a self-closing
                ' one.
                Out.WriteEndElement()
            Next
            ' Closes GpsPnts and then GpsBase, so the points end up nested inside the base
            ' element.
            Out.WriteEndElement()
            Out.WriteEndElement()
        Else
            ' No base or points are written on this path, but the Job and MM3 elements opened
            ' earlier are still closed below, leaving a well-formed file with an empty Job.
            MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Impossibile calcolare le coordinate geografiche dei punti. Creazione file mm3 non riuscita.", striLingua, "TabMsg"), ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        ' These two calls close Job and MM3 on either branch, matching the two elements opened
        ' before the If.
        Out.WriteEndElement()
        Out.WriteEndElement()
        'chiudiamo il root
        Out.WriteEndDocument()
        'Scriviamo il file di output
        Out.Close()
        ' Close has already flushed and released the file; Dispose releases the writer itself.
        Out.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Gives the dialog the temp folder, the coordinate file, mode 2 and a job name from
    ''' TxtNomeJob; ShowDialog blocks until the user closes it, then Dispose frees the form.
    ''' </summary>
    Private Sub RicaricaSuObsatoTPS()
        Dim FS As New FrmObsatoTPS
        Dim NomeJob As String
        FS.Text = ModGlobalTranslate.TradGlob.Traduci("Ricarica coordinate su TPS Obsato", striLingua, "TabMsg")
        FS.ThpTempDir = ThpTempDir
        FS.FileCoord = FileOut
        FS.Modo = 2
        NomeJob = TxtNomeJob.Text.Trim
        ' Names longer than 16 characters are cut to 16, the length the Obsato job name takes.
        If NomeJob.Length > 16 Then NomeJob = NomeJob.Substring(0, 16)
        ' Checked after the cut; a non-empty trimmed name stays non-empty when cut, so only blank
        ' input gets the default.
        If NomeJob = "" Then NomeJob = "JOB_Obsato"
        FS.LibName = NomeJob
        FS.ShowDialog()
        FS.Dispose()
    End Sub
    ''' <summary>
    ''' Same modal pattern as the routine above, but without a job name.
    ''' </summary>
    Private Sub RicaricaSuCube()
        Dim FS As New FrmCube
        FS.Text = ModGlobalTranslate.TradGlob.Traduci("Ricarica punti su Cube-a", striLingua, "TabMsg")
        FS.ThpTempDir = ThpTempDir
        FS.FileCoord = FileOut
        FS.Modo = 2
        FS.ShowDialog()
        FS.Dispose()
    End Sub
    ''' <summary>
    ''' Same modal pattern, also passing the file in FileSR.
    ''' </summary>
    Private Sub RicaricaSuXPad()
        Dim FS As New FrmXPad
        FS.Text = ModGlobalTranslate.TradGlob.Traduci("Ricarica punti su X-Pad", striLingua, "TabMsg")
        FS.ThpTempDir = ThpTempDir
        FS.FileCoord = FileOut
        FS.FileSR = FileSR
        FS.modo = 2
        FS.ShowDialog()
        FS.Dispose()
    End Sub


    ''' <summary>
    ''' Translates the form title first, then every control reachable from Me.Controls.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        Me.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(Me.Text)
        TraduciControlli(Me.Controls)
        If TypeOf Me Is Form Then
            For Each c In Me.Controls
                If TypeOf c Is ToolStrip Then
                    TraduciToolStrip(CType(c, ToolStrip))
                End If
                If TypeOf c Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(c, ToolStripMenuItem))
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Select Case True runs the first Case whose test holds, so subclasses land on their base
    ''' type: a LinkLabel through Label, and MenuStrip and StatusStrip through ToolStrip, from which
    ''' they derive. Other types, such as TextBox, keep their Text as it is.
    ''' </summary>
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
        For Each c As Control In controls
            Select Case True
                Case TypeOf c Is Button
                    c.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(c.Text)
                Case TypeOf c Is Label
                    c.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(c.Text)
                Case TypeOf c Is CheckBox
                    c.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(c.Text)
                Case TypeOf c Is RadioButton
                    c.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(c.Text)
                Case TypeOf c Is TabPage
                    c.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(c.Text)
                Case TypeOf c Is GroupBox
                    c.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(c.Text)
                Case TypeOf c Is ToolStrip
                    TraduciToolStrip(CType(c, ToolStrip))
                Case Else
            End Select
            ' Runs after the control's own text, for every control with children, so controls
            ' inside panels, group boxes and tab pages are reached at any depth.
            If c.HasChildren Then TraduciControlli(c.Controls)
        Next
    End Sub
    ''' <summary>
    ''' ToolStrip items are not Controls, so TraduciControlli cannot reach them and they need this
    ''' separate walk. Items of other types, such as separators or combo boxes, are left untouched.
    ''' </summary>
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        ' Traduzione per gli elementi all'interno della ToolStrip
        For Each item As ToolStripItem In toolStrip.Items
            ' ToolStripStatusLabel derives from ToolStripLabel, so status bar labels also take
            ' this branch.
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                item.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripMenuItem Then
                item.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                item.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
                TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Every drop-down item is translated, whatever its type; recursion follows only menu items, so
    ''' its depth equals the menu's nesting depth.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        ' Traduzione ricorsiva per tutti gli elementi all'interno del menu
        For Each subItem As ToolStripItem In menuItem.DropDownItems
            subItem.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = ModGlobalTranslate.TradGlob.TraduciDaMemoria(subItem.ToolTipText)

            If TypeOf subItem Is ToolStripMenuItem Then
                ' Ricorsione per gestire i sottomenu
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Translates the button's own drop-down list; any submenu inside it goes on through
    ''' TraduciToolStripMenuItems.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        ' Traduzione per gli elementi all'interno del ToolStripDropDownButton
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            item.Text = ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next
    End Sub

End Class
