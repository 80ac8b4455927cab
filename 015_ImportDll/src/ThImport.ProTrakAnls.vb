' Imports a ProTrak .anls survey file, which is JSON, into the shared Libretto field book.
' Importa_ProTrak_Anls reads each entity under the first project entity and builds a PuntoGPS from
' its local coordinates and from the GNSS block nested as JSON text inside XData. The points are
' collected in a list, then copied into Libretto.LibLatLong and, when OpAgg1 is checked, into
' Libretto.LibXYZ. After that AggiungiVRS runs and the book's title, notes and timestamp are set.
' Any exception is reported in a message box and makes the import return False.
Imports System.IO
Imports MediaDevices
Imports System.Data.SQLite
Imports NorbeRix
Imports System.Net.Sockets
Imports System.Xml
Imports System.ComponentModel

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

#Region "Importazione file strumentale .anls (ProTrak)"
    ''' <summary>
    ''' Returns True when at least one point was imported. On an empty entity list or any parsing
    ''' error it shows a translated warning and returns False, and the Libretto arrays reset at the
    ''' start are not restored.
    ''' </summary>
    Private Function Importa_ProTrak_Anls(FileStrum As String) As Boolean
        Dim Punto3D As Co3D
        Dim Contapt As Integer = 0
        Dim contaXYZ As Integer
        Dim myPoint As PuntoGPS
        Dim DataSt As Date

        'inizializza i database
        ReDim Libretto.LibStaz(0)
        ' Each array is cut to the single element 0, which the code below never fills, so imported
        ' records start at index 1.
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Try
            Dim jsonString As String = File.ReadAllText(FileStrum)
            Dim jsonObject As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(jsonString)
            Dim epsgVal As String

            Dim listaPunti As New List(Of PuntoGPS)

            ' Name is read from Project, and an empty name falls back to a fixed title that is
            ' later stored in Libretto.Titolo.
            Dim NomeLib As String = jsonObject("Project")("Name").ToString
            If NomeLib = "" Then
                NomeLib = "Libretto anls"
            End If
            epsgVal = CStr(Convert.ToInt32(jsonObject("Project")("Epsg")))

            ' Navigare all'array "Entities" sotto il primo elemento di "Entities"
            For Each jToken As Newtonsoft.Json.Linq.JToken In jsonObject("Project")("Entities")(0)("Entities")
                ' Each element of Project.Entities[0].Entities must be a JSON object. CType throws
                ' otherwise, and the Catch ends the import.
                Dim item As Newtonsoft.Json.Linq.JObject = CType(jToken, Newtonsoft.Json.Linq.JObject)
                myPoint = New PuntoGPS
                myPoint.Nome = GetValue(item, "Name")
                Punto3D.x = Convert.ToDouble(item("X"))
                Punto3D.y = Convert.ToDouble(item("Y"))
                Punto3D.z = Convert.ToSingle(item("Z"))
                myPoint.PosLoc = Punto3D
                myPoint.Descr = GetValue(item, "Description")
                myPoint.Code = GetValue(item, "Code")
                myPoint.H_Ant = 0
                ' Seven slots are made, but only indices 1 to 6 are read when the Matrice string
                ' is built below.
                ReDim myPoint.MatrixVarCov(6)
                ' XData and its GNSS_DATA member hold JSON text rather than nested objects, so
                ' each is turned back into a string and parsed again.
                Dim xDataStr As String = item("XData").ToString
                Dim xDataObj As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(xDataStr)
                Dim gnssDataStr As String = xDataObj("GNSS_DATA").ToString
                Dim gnssDataObj As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(gnssDataStr)
                myPoint.Lat = GetDoubleValue(gnssDataObj, "latitude")
                ' The file gives latitude and longitude in degrees, and they are kept in radians;
                ' e.g. 45 becomes 45 × π / 180 ≈ 0.7854.
                myPoint.Lat = myPoint.Lat * Math.PI / 180
                myPoint.Lon = GetDoubleValue(gnssDataObj, "longitude")
                myPoint.Lon = myPoint.Lon * Math.PI / 180
                myPoint.H_Ell = GetSingleValue(gnssDataObj, "altitude")
                myPoint.V_Prec = GetSingleValue(gnssDataObj, "vAccuracy")
                myPoint.H_Prec = GetSingleValue(gnssDataObj, "hAccuracy")
                myPoint.Pdop = GetSingleValue(gnssDataObj, "pDop")
                myPoint.Gdop = GetSingleValue(gnssDataObj, "hDop")
                myPoint.NSat = GetShortValue(gnssDataObj, "nSats")
                myPoint.Qual = ConvertQual(GetValue(gnssDataObj, "gnssMode"))
                myPoint.Reference = GetValue(gnssDataObj, "referenceStationId")
                Dim timestamp As Long = GetLongValue(gnssDataObj, "timestamp")
                ' timestamp is Unix time in milliseconds, and DateTimeOffset.DateTime gives the
                ' UTC clock time, which is then split into date and time strings; e.g. 3600000
                ' gives OraRil 01:00:00.
                Dim dateTimeOffset As DateTimeOffset = DateTimeOffset.FromUnixTimeMilliseconds(timestamp)
                DataSt = dateTimeOffset.DateTime
                myPoint.DataRil = DataSt.ToString("dd/MM/yyyy")
                myPoint.OraRil = DataSt.ToString("HH:mm:ss")
                myPoint.TipoPunto = 0
                myPoint.PtoId1 = GetValue(item, "Identifier")
                myPoint.PtoId2 = ""
                myPoint.Risorsa = ""

                listaPunti.Add(myPoint)
            Next

            ' Sized to Count so that points land at 1..Count while index 0 stays unused; e.g.
            ' three entities fill LibLatLong(1) to LibLatLong(3).
            ReDim Preserve Libretto.LibLatLong(listaPunti.Count)
            For Each punto As PuntoGPS In listaPunti
                Contapt = Contapt + 1
                Libretto.LibLatLong(Contapt).NomePtoRil = punto.Nome
                Libretto.LibLatLong(Contapt).LatPtoRil = punto.Lat
                Libretto.LibLatLong(Contapt).LongPtoRil = punto.Lon
                Libretto.LibLatLong(Contapt).HEllPtoRil = punto.H_Ell
                Libretto.LibLatLong(Contapt).HAnt = punto.H_Ant
                Libretto.LibLatLong(Contapt).DescrPtoRil = punto.Descr
                Libretto.LibLatLong(Contapt).CodePtoRil = punto.Code
                Libretto.LibLatLong(Contapt).PDop = punto.Pdop
                Libretto.LibLatLong(Contapt).GDop = punto.Gdop
                Libretto.LibLatLong(Contapt).HPrec = punto.H_Prec
                Libretto.LibLatLong(Contapt).VPrec = punto.V_Prec
                Libretto.LibLatLong(Contapt).NSat = punto.NSat
                Libretto.LibLatLong(Contapt).Qual = punto.Qual
                Libretto.LibLatLong(Contapt).DataRil = punto.DataRil
                Libretto.LibLatLong(Contapt).OraRil = punto.OraRil
                ' The six covariance entries are joined with commas after any decimal comma is
                ' replaced by a dot, so the list reads the same whatever the culture; e.g. 0,5 is
                ' written as 0.5.
                Libretto.LibLatLong(Contapt).Matrice = punto.MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & punto.MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & punto.MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & punto.MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & punto.MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & punto.MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                VerificaMatrice(Libretto.LibLatLong(Contapt).Matrice)
            Next

            If OpAgg1.Checked Then
                'XYZ 
                ReDim Preserve Libretto.LibXYZ(listaPunti.Count)
                ' The XYZ copy takes the local plane coordinates PosLoc instead of latitude and
                ' longitude.
                contaXYZ = 0
                For Each puntoxyz As PuntoGPS In listaPunti
                    contaXYZ = contaXYZ + 1
                    ReDim Preserve Libretto.LibXYZ(contaXYZ)
                    Libretto.LibXYZ(contaXYZ).NomePtoRil = puntoxyz.Nome
                    Libretto.LibXYZ(contaXYZ).PosPtoRil = puntoxyz.PosLoc
                    Libretto.LibXYZ(contaXYZ).DescrPtoRil = puntoxyz.Descr
                    Libretto.LibXYZ(contaXYZ).CodePtoRil = puntoxyz.Code
                Next
            End If

            ' LibLatLong is filled for every parsed entity, so both counters are zero only when
            ' the file has no entities.
            If Contapt = 0 And contaXYZ = 0 Then
                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Importa_ProTrak_Anls = False
                Exit Function
            End If

            ' AggiungiVRS is called only after the point arrays have been filled.
            AggiungiVRS()
            Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
            Libretto.Annotazioni = "Importazione file formato .anls ProTrack"
            Libretto.Titolo = NomeLib
            Importa_ProTrak_Anls = True

        Catch ex As Exception
            ' Restores the default cursor before the error message box is shown.
            System.Windows.Forms.Cursor.Current = Cursors.Default

            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Importa_ProTrak_Anls = False
        End Try
    End Function

#End Region

End Class
