' Reads a job file in XML form and loads its contents into the Libretto arrays: stations with
' their total-station observations, GPS bases with their rover points and statistics, plain
' coordinates and known points. An XmlTextReader walks the file forward only, and each element is
' handled by a Select Case on its name. Nested elements arrive flat, so context is carried between
' elements by state: RecStaz/j, RecGps/jGps and RecInquad point at the current records, and UltRif
' records which kind of element last opened a record. Order in the file therefore matters: points
' follow their station or base, and observations, coordinates and statistics follow their point.
' After reading, the result is checked for emptiness, then post-processing runs and GPS station
' names are numbered.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Math
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.Strings
Imports NorbeRix
Imports Language.Lingue
Imports EvreRia
Imports System.Xml
Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    '=========================================================
    '-------------- Import Strumentale Topcon mm3------------
    '=========================================================
    Private Function Importa_Topcon_mm3(ByVal FileStrum As String, ByVal Titolo As String) As Boolean
        Dim codici As New CalcGPS
        ' j indexes the current station's observed points and jGps indexes the current base's
        ' rover points; as Short they overflow past 32767, and the exception is caught below so
        ' the import returns False.
        Dim i, j, jGps As Short
        ' Today's date, used as the start and end date of every GPS base until its start_date or
        ' end_date attribute replaces it.
        Dim DataGlob As String = Format(Now, "dd/MM/yyyy")
        ' NomePto and CodPto hold the name and description of the most recent point, station, base
        ' or known point, so a later PlaniCoords element can label the LibXYZ record it creates.
        Dim NomePto$ = ""
        Dim CodPto$ = ""
        ' Holds the qxx, qxy, qxz, qyy, qyz, qzz values of the current GpsStat at indices 1 to 6;
        ' index 0 is never used.
        Dim VetOrtMin(6) As Single
        ' Each Rec counter is the highest filled index of its array; slot 0 stays empty, so the
        ' records are 1-based.
        Dim RecStaz As Short = 0
        Dim RecGps As Short = 0
        Dim RecLatLong As Short = 0
        Dim RecLivell As Short = 0
        Dim RecAll As Short = 0
        Dim RecInquad As Short = 0
        ' Kind of the element that last opened a record, one of the TipoRif values; it decides
        ' where PlaniCoords and GeoCoords values are written.
        Dim UltRif As Short

        ' Resetting every array to a single empty slot discards the records of any earlier import,
        ' so each call starts from scratch.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        ' Starts as the caller's title and is replaced by the Job name attribute; it reaches
        ' Libretto.Titolo only when reading ends without an exception.
        Dim TitoloOriginale = Titolo

        'Lettura testata libretto-------------------------------------------------------------------------------------------------
        Libretto.Annotazioni = Titolo & vbNewLine & FileStrum.Substring(FileStrum.LastIndexOf("\") + 1)
        ' Default timestamp, overwritten verbatim by the Job date attribute when present.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        Dim XmlReader As New XmlTextReader(FileStrum) 'reader
        ' With no resolver, external DTDs and entities referenced by the file are not fetched.
        XmlReader.XmlResolver = Nothing

        Try
            ' Every node is visited in document order, but only element starts are handled; their
            ' attributes are read in place with MoveToNextAttribute, and child elements come in
            ' later iterations.
            While XmlReader.Read()
                If XmlReader.NodeType = XmlNodeType.Element Then
                    Select Case XmlReader.Name
                        Case "Job"
                            If XmlReader.HasAttributes Then
                                While XmlReader.MoveToNextAttribute()
                                    Select Case XmlReader.Name
                                        Case "name"
                                            TitoloOriginale = XmlReader.Value
                                        Case "date"
                                            Libretto.DataOra = XmlReader.Value
                                    End Select
                                End While
                            End If

                        ' The name attribute opens the station record, so it has to precede
                        ' instrument_height, which writes to whatever record RecStaz points at.
                        Case "Station"
                            'Stazioni ---------------------
                            If XmlReader.HasAttributes Then
                                While XmlReader.MoveToNextAttribute()
                                    Select Case XmlReader.Name
                                        Case "name"
                                            ' j goes back to 0 and NomePtoRil gets a single slot,
                                            ' so this station's observed points start at index 1.
                                            RecStaz = RecStaz + 1
                                            j = 0
                                            ReDim Preserve Libretto.LibStaz(RecStaz)
                                            ReDim Preserve Libretto.LibStaz(RecStaz).NomePtoRil(j)
                                            Libretto.LibStaz(RecStaz).NomeStaz = XmlReader.Value
                                            Libretto.LibStaz(RecStaz).HStaz = 0
                                            Libretto.LibStaz(RecStaz).DescrStaz = "Stazione"
                                            NomePto = Libretto.LibStaz(RecStaz).NomeStaz
                                            CodPto = "Stazione"
                                            ' Coordinates that follow a station are stored as a
                                            ' LibXYZ record under the station name with the
                                            ' description Stazione.
                                            UltRif = TipoRif.Staz
                                        Case "instrument_height"
                                            Libretto.LibStaz(RecStaz).HStaz = Val(XmlReader.Value)
                                    End Select
                                End While
                            End If

                        ' Each name attribute adds one observed point to the current station.
                        Case "Pnt"
                            'Pnt -----------------------------------------------------------------------------
                            If XmlReader.HasAttributes Then
                                While XmlReader.MoveToNextAttribute()
                                    Select Case XmlReader.Name
                                        Case "name"
                                            j = j + 1

                                            'TPS collegato a stazione---------------------------------
                                            ReDim Preserve Libretto.LibStaz(RecStaz).NomePtoRil(j)
                                            ReDim Preserve Libretto.LibStaz(RecStaz).AzimPtoRil(j)
                                            ReDim Preserve Libretto.LibStaz(RecStaz).ZenPtoRil(j)
                                            ReDim Preserve Libretto.LibStaz(RecStaz).HPrPtoRil(j)
                                            ReDim Preserve Libretto.LibStaz(RecStaz).DistPtoRil(j)
                                            ReDim Preserve Libretto.LibStaz(RecStaz).DescrPtoRil(j)
                                            ReDim Preserve Libretto.LibStaz(RecStaz).CodePtoRil(j)

                                            Libretto.LibStaz(RecStaz).NomePtoRil(j) = XmlReader.Value
                                            NomePto = Libretto.LibStaz(RecStaz).NomePtoRil(j)
                                            ' Defaults used when the point has no desc attribute:
                                            ' description nn and code NN.
                                            Libretto.LibStaz(RecStaz).DescrPtoRil(j) = "nn"
                                            Libretto.LibStaz(RecStaz).CodePtoRil(j) = "NN"
                                            CodPto = "nn"
                                            UltRif = TipoRif.All
                                        Case "desc"
                                            Libretto.LibStaz(RecStaz).DescrPtoRil(j) = XmlReader.Value
                                            CodPto = Libretto.LibStaz(RecStaz).DescrPtoRil(j)
                                            ' The code is the description in upper case, e.g. desc
                                            ' pole gives code POLE.
                                            Libretto.LibStaz(RecStaz).CodePtoRil(j) = Libretto.LibStaz(RecStaz).DescrPtoRil(j).ToUpper
                                    End Select

                                End While
                            End If

                        ' Observation values go to point j of station RecStaz, so a RawObservation
                        ' must follow its Pnt; Val reads the leading number with a dot decimal
                        ' whatever the culture and gives 0 for text that is not numeric, e.g.
                        ' 12.5m gives 12.5.
                        Case "RawObservation"
                            'Misure --------------------------------------------------------------------------
                            If XmlReader.HasAttributes Then
                                While XmlReader.MoveToNextAttribute()
                                    Select Case XmlReader.Name
                                        Case "target_height"
                                            Libretto.LibStaz(RecStaz).HPrPtoRil(j) = Val(XmlReader.Value)
                                        Case "horiz_angle"
                                            Libretto.LibStaz(RecStaz).AzimPtoRil(j) = Val(XmlReader.Value)
                                        Case "zenit_angle"
                                            Libretto.LibStaz(RecStaz).ZenPtoRil(j) = Val(XmlReader.Value)
                                        Case "slope_distance"
                                            Libretto.LibStaz(RecStaz).DistPtoRil(j) = Val(XmlReader.Value)
                                    End Select
                                End While
                            End If

                        Case "PlaniCoords"
                            'Coordinate ----------------------------------------------------------------------
                            If XmlReader.HasAttributes Then

                                'Coordinate punti rilevati ------------------------------------------------
                                If UltRif = TipoRif.Staz Or UltRif = TipoRif.GPS Or UltRif = TipoRif.Vett Or UltRif = TipoRif.All Then
                                    If NomePto <> "" And OpAgg1.Checked = True Then
                                        RecAll = RecAll + 1
                                        ReDim Preserve Libretto.LibXYZ(RecAll)
                                        Libretto.LibXYZ(RecAll).NomePtoRil = NomePto
                                        Libretto.LibXYZ(RecAll).DescrPtoRil = CodPto
                                        Libretto.LibXYZ(RecAll).CodePtoRil = CodPto.ToUpper
                                        ' North goes to y, east to x and elevation to z, so x,y is
                                        ' an east,north pair.
                                        While XmlReader.MoveToNextAttribute()
                                            Select Case XmlReader.Name
                                                Case "north"
                                                    Libretto.LibXYZ(RecAll).PosPtoRil.y = Val(XmlReader.Value)
                                                Case "east"
                                                    Libretto.LibXYZ(RecAll).PosPtoRil.x = Val(XmlReader.Value)
                                                Case "elevation"
                                                    Libretto.LibXYZ(RecAll).PosPtoRil.z = Val(XmlReader.Value)
                                            End Select
                                        End While
                                    End If
                                End If

                                ' After a KnownPoint the same attributes fill the position of the
                                ' current known point instead of creating a LibXYZ record.
                                If UltRif = TipoRif.Inquadramento Then
                                    While XmlReader.MoveToNextAttribute()
                                        Select Case XmlReader.Name
                                            Case "north"
                                                Libretto.Inquadramenti(RecInquad).PosPto.y = Val(XmlReader.Value)
                                            Case "east"
                                                Libretto.Inquadramenti(RecInquad).PosPto.x = Val(XmlReader.Value)
                                            Case "elevation"
                                                Libretto.Inquadramenti(RecInquad).PosPto.z = Val(XmlReader.Value)
                                        End Select
                                    End While
                                End If

                            End If

                        ' A name attribute opens a new GPS base and later attributes fill it, so
                        ' name must come first among them.
                        Case "GpsBase"
                            If XmlReader.HasAttributes Then
                                While XmlReader.MoveToNextAttribute()
                                    Select Case XmlReader.Name
                                        Case "name"
                                            'Nuovo record
                                            RecGps = RecGps + 1
                                            ' jGps goes back to 0 and NomePtoRil gets a single
                                            ' slot, so the base's rover points start at index 1.
                                            jGps = 0
                                            ReDim Preserve Libretto.LibGPS(RecGps)
                                            ReDim Preserve Libretto.LibGPS(RecGps).NomePtoRil(jGps)
                                            Libretto.LibGPS(RecGps).NomeStaz = XmlReader.Value
                                            Libretto.LibGPS(RecGps).HBase = 0
                                            Libretto.LibGPS(RecGps).DataInizio = DataGlob
                                            Libretto.LibGPS(RecGps).DataFine = DataGlob
                                            ' Start and end times default to the current time in
                                            ' HH:mm until start_time or end_time replaces them.
                                            Libretto.LibGPS(RecGps).OraInizio = Format(Now, "HH:mm")
                                            Libretto.LibGPS(RecGps).OraFine = Format(Now, "HH:mm")
                                            NomePto = Libretto.LibGPS(RecGps).NomeStaz
                                            UltRif = TipoRif.GPS
                                        Case "start_date"
                                            Libretto.LibGPS(RecGps).DataInizio = XmlReader.Value
                                        Case "start_time"
                                            Libretto.LibGPS(RecGps).OraInizio = XmlReader.Value
                                        Case "end_date"
                                            Libretto.LibGPS(RecGps).DataFine = XmlReader.Value
                                        Case "end_time"
                                            Libretto.LibGPS(RecGps).OraFine = XmlReader.Value
                                        ' Only the exact value RTK gives Metodo 0; any other
                                        ' correction value gives 1.
                                        Case "correction"
                                            If XmlReader.Value = "RTK" Then
                                                Libretto.LibGPS(RecGps).Metodo = 0
                                            Else
                                                Libretto.LibGPS(RecGps).Metodo = 1
                                            End If

                                    End Select
                                End While
                            End If

                        ' GeoCoords serves two roles chosen by UltRif: after a GpsBase it gives
                        ' the base position, after a GpsPnt it gives the rover position.
                        Case "GeoCoords"
                            'Antenna ----------------------------------------------------------------
                            If XmlReader.HasAttributes Then
                                While XmlReader.MoveToNextAttribute()
                                    ' Base geocentric cfx, cfy, cfz and antenna height are stored
                                    ' as read.
                                    If UltRif = TipoRif.GPS Then
                                        'Punto stazione GPS
                                        Select Case XmlReader.Name
                                            Case "cfx"
                                                Libretto.LibGPS(RecGps).Geocentriche.x = Val(XmlReader.Value)
                                            Case "cfy"
                                                Libretto.LibGPS(RecGps).Geocentriche.y = Val(XmlReader.Value)
                                            Case "cfz"
                                                Libretto.LibGPS(RecGps).Geocentriche.z = Val(XmlReader.Value)
                                            Case "antenna_height"
                                                Libretto.LibGPS(RecGps).HBase = Val(XmlReader.Value)
                                        End Select
                                    End If

                                    ' Rover positions are stored as a baseline from the base, e.g.
                                    ' base cfx 4500000.0 and point cfx 4500012.5 give x 12.5; the
                                    ' base's GeoCoords must therefore be read before its points'
                                    ' GeoCoords.
                                    If UltRif = TipoRif.Vett Then
                                        Select Case XmlReader.Name
                                            Case "cfx"
                                                Libretto.LibGPS(RecGps).BaselinePtoRil(jGps).x = Val(XmlReader.Value) - Libretto.LibGPS(RecGps).Geocentriche.x
                                            Case "cfy"
                                                Libretto.LibGPS(RecGps).BaselinePtoRil(jGps).y = Val(XmlReader.Value) - Libretto.LibGPS(RecGps).Geocentriche.y
                                            Case "cfz"
                                                Libretto.LibGPS(RecGps).BaselinePtoRil(jGps).z = Val(XmlReader.Value) - Libretto.LibGPS(RecGps).Geocentriche.z
                                            Case "antenna_height"
                                                Libretto.LibGPS(RecGps).HAntenna(jGps) = Val(XmlReader.Value)
                                        End Select
                                    End If

                                End While
                            End If

                        Case "GpsPnt"
                            'Pnt -----------------------------------------------------------------------------
                            If XmlReader.HasAttributes Then
                                While XmlReader.MoveToNextAttribute()
                                    Select Case XmlReader.Name
                                        ' Each name adds one rover point to the current base.
                                        Case "name"
                                            jGps = jGps + 1
                                            ' The fourteen per-point arrays grow together so that
                                            ' index jGps ties name, baseline, antenna height,
                                            ' statistics, quality and time of one point.
                                            ReDim Preserve Libretto.LibGPS(RecGps).NomePtoRil(jGps)
                                            ReDim Preserve Libretto.LibGPS(RecGps).BaselinePtoRil(jGps)
                                            ReDim Preserve Libretto.LibGPS(RecGps).HAntenna(jGps)
                                            ReDim Preserve Libretto.LibGPS(RecGps).CodePtoRil(jGps)
                                            ReDim Preserve Libretto.LibGPS(RecGps).DescrPtoRil(jGps)
                                            ReDim Preserve Libretto.LibGPS(RecGps).Matrice(jGps)
                                            ReDim Preserve Libretto.LibGPS(RecGps).Pdop(jGps)
                                            ReDim Preserve Libretto.LibGPS(RecGps).Gdop(jGps)
                                            ReDim Preserve Libretto.LibGPS(RecGps).Hprec(jGps)
                                            ReDim Preserve Libretto.LibGPS(RecGps).Vprec(jGps)
                                            ReDim Preserve Libretto.LibGPS(RecGps).NSat(jGps)
                                            ReDim Preserve Libretto.LibGPS(RecGps).Qual(jGps)
                                            ReDim Preserve Libretto.LibGPS(RecGps).DataRil(jGps)
                                            ReDim Preserve Libretto.LibGPS(RecGps).OraRil(jGps)
                                            Libretto.LibGPS(RecGps).NomePtoRil(jGps) = XmlReader.Value
                                            ' Defaults kept when no GpsStat follows: a matrix of
                                            ' six zeros and PDOP and GDOP of 3.
                                            Libretto.LibGPS(RecGps).Matrice(jGps) = "0,0,0,0,0,0"
                                            Libretto.LibGPS(RecGps).Pdop(jGps) = 3
                                            Libretto.LibGPS(RecGps).Gdop(jGps) = 3
                                            Libretto.LibGPS(RecGps).DescrPtoRil(jGps) = "nn"
                                            Libretto.LibGPS(RecGps).CodePtoRil(jGps) = "NN"
                                            NomePto = Libretto.LibGPS(RecGps).NomePtoRil(jGps)
                                            CodPto = "nn"
                                            UltRif = TipoRif.Vett

                                        Case "desc"
                                            Libretto.LibGPS(RecGps).DescrPtoRil(jGps) = XmlReader.Value
                                            CodPto = Libretto.LibGPS(RecGps).DescrPtoRil(jGps)
                                            Libretto.LibGPS(RecGps).CodePtoRil(jGps) = Libretto.LibGPS(RecGps).DescrPtoRil(jGps).ToUpper
                                        ' Solution text is mapped to a quality number: fixed 4,
                                        ' float 5, calc 7, auto 1, and 0 for anything else.
                                        Case "solution"
                                            Select Case XmlReader.Value
                                                Case "fixed"
                                                    Libretto.LibGPS(RecGps).Qual(jGps) = 4
                                                Case "float"
                                                    Libretto.LibGPS(RecGps).Qual(jGps) = 5
                                                Case "calc"
                                                    Libretto.LibGPS(RecGps).Qual(jGps) = 7
                                                Case "auto"
                                                    Libretto.LibGPS(RecGps).Qual(jGps) = 1
                                                Case Else
                                                    Libretto.LibGPS(RecGps).Qual(jGps) = 0
                                            End Select

                                        Case "date"
                                            ' Dashes become slashes, so a yyyy-MM-dd value is
                                            ' stored as yyyy/MM/dd.
                                            Libretto.LibGPS(RecGps).DataRil(jGps) = XmlReader.Value.Replace("-", "/")
                                        Case "time"
                                            Libretto.LibGPS(RecGps).OraRil(jGps) = XmlReader.Value
                                    End Select
                                End While
                            End If

                        ' Statistics go to point jGps of base RecGps, so GpsStat must follow its
                        ' GpsPnt.
                        Case "GpsStat"
                            'Vettore ortogonale, PDOP, ---------------------------------------------------------------------------
                            If XmlReader.HasAttributes Then
                                ' Only qxx is reset here; it is the flag that decides below
                                ' whether a matrix was read.
                                VetOrtMin(1) = 0
                                While XmlReader.MoveToNextAttribute()
                                    Select Case XmlReader.Name
                                        Case "pdop"
                                            Libretto.LibGPS(RecGps).Pdop(jGps) = Val(XmlReader.Value)
                                        Case "gdop"
                                            Libretto.LibGPS(RecGps).Gdop(jGps) = Val(XmlReader.Value)
                                        Case "qxx"
                                            VetOrtMin(1) = Val(XmlReader.Value)
                                        Case "qxy"
                                            VetOrtMin(2) = Val(XmlReader.Value)
                                        Case "qxz"
                                            VetOrtMin(3) = Val(XmlReader.Value)
                                        Case "qyy"
                                            VetOrtMin(4) = Val(XmlReader.Value)
                                        Case "qyz"
                                            VetOrtMin(5) = Val(XmlReader.Value)
                                        Case "qzz"
                                            VetOrtMin(6) = Val(XmlReader.Value)
                                        Case "hrms"
                                            Libretto.LibGPS(RecGps).Hprec(jGps) = Val(XmlReader.Value)
                                        Case "vrms"
                                            Libretto.LibGPS(RecGps).Vprec(jGps) = Val(XmlReader.Value)
                                    End Select
                                End While
                                ' When qxx is nonzero, the six values are formatted with the
                                ' pattern 0.000000000 and joined by commas into Matrice, in the
                                ' order qxx, qxy, qxz, qyy, qyz, qzz.
                                If VetOrtMin(1) <> 0 Then
                                    Libretto.LibGPS(RecGps).Matrice(jGps) = MyOutFormat(VetOrtMin(1), "0.000000000", 0) & "," & MyOutFormat(VetOrtMin(2), "0.000000000", 0) & "," & MyOutFormat(VetOrtMin(3), "0.000000000", 0) & "," & MyOutFormat(VetOrtMin(4), "0.000000000", 0) & "," & MyOutFormat(VetOrtMin(5), "0.000000000", 0) & "," & MyOutFormat(VetOrtMin(6), "0.000000000", 0)
                                End If
                            End If

                        ' The satellite count is the sum of the three constellations, e.g. 8 GPS,
                        ' 6 GLONASS and 4 Galileo give 18; += also accumulates across repeated
                        ' GpsSat elements for one point.
                        Case "GpsSat"
                            If XmlReader.HasAttributes Then
                                While XmlReader.MoveToNextAttribute()
                                    Select Case XmlReader.Name
                                        Case "no_gps"
                                            Libretto.LibGPS(RecGps).NSat(jGps) += Val(XmlReader.Value)
                                        Case "no_glonass"
                                            Libretto.LibGPS(RecGps).NSat(jGps) += Val(XmlReader.Value)
                                        Case "no_galileo"
                                            Libretto.LibGPS(RecGps).NSat(jGps) += Val(XmlReader.Value)
                                    End Select
                                End While
                            End If

                        ' A name attribute adds a known point; UltRif switches so the next
                        ' PlaniCoords fills its position.
                        Case "KnownPoint"
                            'Inquadramentia  ----------------------------------------------------------------------------
                            If XmlReader.HasAttributes Then
                                While XmlReader.MoveToNextAttribute()
                                    Select Case XmlReader.Name
                                        Case "name"
                                            'Nuovo record
                                            RecInquad = RecInquad + 1
                                            ReDim Preserve Libretto.Inquadramenti(RecInquad)
                                            Libretto.Inquadramenti(RecInquad).NomePto = XmlReader.Value
                                            NomePto = Libretto.Inquadramenti(RecInquad).NomePto
                                            UltRif = TipoRif.Inquadramento
                                    End Select
                                End While
                            End If

                    End Select
                End If
            End While

        Catch ex As Exception
            ' Any failure, such as malformed XML or an index past an array's end, closes the
            ' reader and shows the translated message with the exception text; Libretto keeps
            ' whatever was read before the failure and Titolo is left unchanged.
            XmlReader.Close()
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
        Libretto.Titolo = TitoloOriginale

        XmlReader.Close()

        'Verifica se c'è stato qualche problema nella lettura del file
        If RecStaz = 0 And RecGps = 0 And RecLatLong = 0 And RecLivell = 0 And RecAll = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Else

            'Elimina misure gps doppie
            If OpAgg2.Checked Then
                ' Runs only when OpAgg2 is checked, on the GPS records just read.
                EliminaMisureGpsDoppie()
            End If

            ' These steps run unconditionally and in this order, once reading has succeeded and
            ' the content check has passed.
            SistemaPuntiLatLongSuBase()

            'Eliminazione inquadramenti doppi (solo nella maschera di calcolo)
            EliminaInquadramentiDoppi()

            'Aggiunta collegamenti VRS che abbiano una base di riferimento collegata
            AggiungiVRS()

            'Aggiunge un numero progressivo ai nomi delle stazioni per renderli univoci
            For JJ = 1 To Libretto.LibGPS.GetUpperBound(0)
                ' Empty station names are left empty rather than becoming just a number.
                If Libretto.LibGPS(JJ).NomeStaz <> "" Then
                    Libretto.LibGPS(JJ).NomeStaz = Libretto.LibGPS(JJ).NomeStaz & JJ.ToString.Trim
                End If
            Next

            Return True

        End If
    End Function
End Class
