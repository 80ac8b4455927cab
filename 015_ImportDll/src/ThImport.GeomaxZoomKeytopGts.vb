' Two importers read instrument text files line by line and rebuild the shared Libretto structure,
' which holds stations with their observations and coordinate points. Each one empties Libretto's
' arrays, splits every line with estrai into the shared StrEstr array and dispatches on the record
' tag. Records are appended to arrays grown with ReDim Preserve, and counters are raised before
' use, so slot 0 stays empty. The pipe-separated importer also copies descriptions and codes from
' coordinate points onto observations of the same name. Both then set title, notes and timestamp,
' close the reader and return False on an exception or when nothing was imported.
Imports Microsoft.VisualBasic.FileIO
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

#Disable Warning IDE1006 ' Naming Styles

    ''' <summary>
    ''' Reads a pipe-separated file with JB (job), ST (station), CD (current description and code),
    ''' OR/MS (observation) and PT/PR (coordinate point) records. JobName is used as the title
    ''' unless a JB record supplies one.
    ''' </summary>
    Private Function Importa_Geomax_Zoom_TPS(ByVal FileStrum As String, ByVal JobName As String) As Boolean
        'Importazione da tutte le stazioni Geomax Zoomxx e Nivel
        Dim j, u, v, k, c, i As Short
        Dim ContaStaz As Short = 0
        Dim contaRil As Short = 0
        Dim contaGps As Short = 0
        Dim contaAltri As Short = 0
        Dim contaXYZ As Short = 0
        ' Shrinking every array to a single empty slot discards whatever the previous import left
        ' in Libretto.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        Dim NomeJob As String = JobName
        Dim Annotazioni As String = "Misure con file di formato frt"
        Dim ss As String
        Dim TestoLetto As String
        Dim BufferTot() As String
        ' These placeholders go on every observation until a CD record replaces them, and the
        ' merge pass after the loop treats them as "not set".
        Dim sScan As String = "nn"
        Dim sCod As String = "NN"
        Dim UltStazIns As Short
        Dim NumTratte As Short
        Dim s As New System.IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try
            Do Until s.EndOfStream
                TestoLetto = s.ReadLine
                ' estrai fills StrEstr with this line's pipe-separated fields, and every branch
                ' below reads them by position.
                estrai("|", TestoLetto, 7)
                Select Case StrEstr(0)
                    ' Each JB field changes something only when it is non-blank, so notes become
                    ' for example "Misure con file di formato frt - A - B".
                    Case "JB"
                        If StrEstr(1).Trim() <> "" Then
                            NomeJob = StrEstr(1).Trim
                        End If
                        If StrEstr(2).Trim <> "" Then
                            Annotazioni = Annotazioni & " - " & StrEstr(2).Trim
                        End If
                        If StrEstr(3).Trim <> "" Then
                            Annotazioni = Annotazioni & " - " & StrEstr(3).Trim
                        End If
                    ' Starting a station resets c, so its observations are numbered from 1. Sizing
                    ' NomePtoRil to slot 0 lets the merge loop call GetUpperBound on a station
                    ' that has no observations.
                    Case "ST"
                        ContaStaz += 1
                        c = 0
                        ReDim Preserve Libretto.LibStaz(ContaStaz)
                        ReDim Preserve Libretto.LibStaz(ContaStaz).NomePtoRil(c)
                        If StrEstr(1).Trim = "" Then StrEstr(1) = "ERR"
                        StrEstr(1) = StrEstr(1).ToUpper.Trim
                        Libretto.LibStaz(ContaStaz).NomeStaz = StrEstr(1)
                        Libretto.LibStaz(ContaStaz).HStaz = Val(StrEstr(2))
                        If StrEstr(3) = "" Then StrEstr(3) = "stazione"
                        Libretto.LibStaz(ContaStaz).DescrStaz = StrEstr(3)
                    ' Values set here stick to all following OR/MS observations until the next CD
                    ' record, and blank fields keep the previous value.
                    Case "CD"
                        If StrEstr(2).Trim <> "" Then
                            sScan = StrEstr(2).Trim
                        End If
                        If StrEstr(1).Trim = "" Then
                        Else
                            sCod = StrEstr(1).Trim.ToUpper
                        End If
                    ' Observations belong to the most recent station. The fields are name,
                    ' horizontal angle, zenith angle, distance and prism height, and distance
                    ' comes before height in the file.
                    Case "OR", "MS"
                        c += 1
                        ReDim Preserve Libretto.LibStaz(ContaStaz).NomePtoRil(c)
                        ReDim Preserve Libretto.LibStaz(ContaStaz).AzimPtoRil(c)
                        ReDim Preserve Libretto.LibStaz(ContaStaz).ZenPtoRil(c)
                        ReDim Preserve Libretto.LibStaz(ContaStaz).HPrPtoRil(c)
                        ReDim Preserve Libretto.LibStaz(ContaStaz).DistPtoRil(c)
                        ReDim Preserve Libretto.LibStaz(ContaStaz).DescrPtoRil(c)
                        ReDim Preserve Libretto.LibStaz(ContaStaz).CodePtoRil(c)
                        ' A blank point name is stored as "ERR", and names are upper-cased so they
                        ' can match coordinate point names.
                        If StrEstr(1).Trim = "" Then StrEstr(1) = "ERR"
                        StrEstr(1) = StrEstr(1).ToUpper.Trim
                        Libretto.LibStaz(ContaStaz).NomePtoRil(c) = StrEstr(1)
                        Libretto.LibStaz(ContaStaz).AzimPtoRil(c) = Val(StrEstr(2))
                        Libretto.LibStaz(ContaStaz).ZenPtoRil(c) = Val(StrEstr(3))
                        Libretto.LibStaz(ContaStaz).DistPtoRil(c) = Val(StrEstr(4))
                        Libretto.LibStaz(ContaStaz).HPrPtoRil(c) = Val(StrEstr(5))
                        Libretto.LibStaz(ContaStaz).DescrPtoRil(c) = sScan
                        Libretto.LibStaz(ContaStaz).CodePtoRil(c) = sCod
                    ' Field 5 supplies both the point's description and its upper-cased code.
                    Case "PT", "PR"
                        contaXYZ += 1
                        ReDim Preserve Libretto.LibXYZ(contaXYZ)
                        Libretto.LibXYZ(contaXYZ).NomePtoRil = StrEstr(1).ToUpper.Trim
                        Libretto.LibXYZ(contaXYZ).PosPtoRil.x = Val(StrEstr(2))
                        Libretto.LibXYZ(contaXYZ).PosPtoRil.y = Val(StrEstr(3))
                        Libretto.LibXYZ(contaXYZ).PosPtoRil.z = Val(StrEstr(4))
                        Libretto.LibXYZ(contaXYZ).DescrPtoRil = StrEstr(5)
                        Libretto.LibXYZ(contaXYZ).CodePtoRil = StrEstr(5).ToUpper
                End Select
            Loop
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            s.Dispose()
            Return False
        End Try
        ' The merge pass runs only when coordinate points were read. For each observation,
        ' TrovaXYZ looks up the point with the same name and returns its index in k, and because
        ' slot 0 is unused, only k > 0 means a match.
        If contaXYZ > 0 Then
            For u = 1 To Libretto.LibStaz.GetUpperBound(0)
                For v = 1 To Libretto.LibStaz(u).NomePtoRil.GetUpperBound(0)
                    k = -1
                    TrovaXYZ(Libretto.LibXYZ, Libretto.LibStaz(u).NomePtoRil(v), k)
                    If k > 0 Then
                        ' Values are copied only when the observation still has the placeholder or
                        ' a blank and the point has a real value. For example, observation P12
                        ' with "nn" and point P12 described "muro" becomes "muro".
                        If (Libretto.LibStaz(u).DescrPtoRil(v).Trim = "nn" Or Libretto.LibStaz(u).DescrPtoRil(v).Trim = "") And
                            Libretto.LibXYZ(k).DescrPtoRil.Trim <> "" Then
                            Libretto.LibStaz(u).DescrPtoRil(v) = Libretto.LibXYZ(k).DescrPtoRil.Trim
                        End If
                        If (Libretto.LibStaz(u).CodePtoRil(v).Trim = "NN" Or Libretto.LibStaz(u).CodePtoRil(v).Trim = "") And
                            Libretto.LibXYZ(k).CodePtoRil.Trim <> "" Then
                            Libretto.LibStaz(u).CodePtoRil(v) = Libretto.LibXYZ(k).CodePtoRil.Trim
                        End If
                    End If
                Next v
            Next u
        End If
        ' With OpAgg1 unchecked, coordinate points serve only the merge above and are then
        ' dropped. Zeroing contaXYZ also removes them from the emptiness check below.
        If OpAgg1.Checked = False Then
            contaXYZ = 0
            ReDim Libretto.LibXYZ(0)
        End If
        Libretto.Titolo = NomeJob
        Libretto.Annotazioni = Annotazioni
        ' The timestamp is stored as text in a fixed day-month-year, 24-hour format.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        s.Close()
        s.Dispose()
        ' A file that holds only PT/PR records therefore counts as empty when OpAgg1 is unchecked.
        If ContaStaz = 0 And contaRil = 0 And contaGps = 0 And contaAltri = 0 And contaXYZ = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Reads a comma-separated Keytop GTS file. An STN record opens a station, SS opens an
    ''' observation with its target height, and SD fills the angles and distance of the latest
    ''' observation. Titolo becomes both the title and part of the notes.
    ''' </summary>
    Private Function Importa_Keytop_GTS(FileStrum As String, Titolo As String) As Boolean
        Dim s As Short
        Dim contaStz, contaRil, contaGps, contaAltri, contaXYZ As Short
        contaStz = 0
        contaRil = 0
        contaGps = 0
        contaAltri = 0
        contaXYZ = 0
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        Dim sTit As String = Titolo
        Dim sAnnot As String
        Dim nLin As Integer
        Dim s2 As String
        Dim TestoLetto As String
        Dim BufferTot() As String
        Dim sFlDr As String
        Dim sScan As String
        Dim sCod As String
        Dim d, m, t As Double
        Dim s1 As New System.IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try
            Do Until s1.EndOfStream
                ' The tag is taken from the first four characters, so shorter lines are skipped
                ' instead of failing in Substring.
                TestoLetto = s1.ReadLine.Trim
                If TestoLetto.Length < 4 Then Continue Do
                ' Trimming the four-character prefix turns a tag such as "SS  " into "SS", so it
                ' matches the Case labels.
                s2 = TestoLetto.Substring(0, 4).Trim.ToUpper
                Select Case s2
                    Case "STN"
                        ' Substring(7) drops the fixed-width prefix before the fields. A tagged
                        ' line shorter than seven characters throws here and ends the import
                        ' through the Catch block.
                        TestoLetto = TestoLetto.Substring(7).Trim
                        estrai(",", TestoLetto, 3)
                        contaStz += 1
                        ' contaRil is the observation index inside the current station, so it
                        ' restarts at 0 for each station.
                        contaRil = 0
                        ReDim Preserve Libretto.LibStaz(contaStz)
                        ReDim Preserve Libretto.LibStaz(contaStz).NomePtoRil(contaRil)
                        Libretto.LibStaz(contaStz).NomeStaz = StrEstr(0).Trim
                        Libretto.LibStaz(contaStz).HStaz = Val(StrEstr(1))
                        If StrEstr(2) = "" Then StrEstr(2) = "Stazione"
                        Libretto.LibStaz(contaStz).DescrStaz = StrEstr(2)
                    ' SS is ignored before the first station. Its fields are point name, target
                    ' height and description, and a blank description becomes "nn", which is also
                    ' upper-cased into the code.
                    Case "SS"
                        If contaStz > 0 Then
                            TestoLetto = TestoLetto.Substring(7).Trim
                            estrai(",", TestoLetto, 3)
                            contaRil += 1
                            ReDim Preserve Libretto.LibStaz(contaStz).NomePtoRil(contaRil)
                            ReDim Preserve Libretto.LibStaz(contaStz).AzimPtoRil(contaRil)
                            ReDim Preserve Libretto.LibStaz(contaStz).ZenPtoRil(contaRil)
                            ReDim Preserve Libretto.LibStaz(contaStz).HPrPtoRil(contaRil)
                            ReDim Preserve Libretto.LibStaz(contaStz).DistPtoRil(contaRil)
                            ReDim Preserve Libretto.LibStaz(contaStz).DescrPtoRil(contaRil)
                            ReDim Preserve Libretto.LibStaz(contaStz).CodePtoRil(contaRil)
                            Libretto.LibStaz(contaStz).NomePtoRil(contaRil) = StrEstr(0).Trim
                            Libretto.LibStaz(contaStz).HPrPtoRil(contaRil) = Val(StrEstr(1))
                            If StrEstr(2) = "" Then StrEstr(2) = "nn"
                            Libretto.LibStaz(contaStz).DescrPtoRil(contaRil) = StrEstr(2)
                            Libretto.LibStaz(contaStz).CodePtoRil(contaRil) = StrEstr(2).ToUpper
                        End If
                    ' SD completes the latest SS observation with field 0 as zenith, field 1 as
                    ' horizontal angle and field 2 as distance. A second SD for the same
                    ' observation overwrites the first.
                    Case "SD"
                        If contaStz > 0 And contaRil > 0 Then
                            TestoLetto = TestoLetto.Substring(7).Trim
                            estrai(",", TestoLetto, 3)
                            Libretto.LibStaz(contaStz).DistPtoRil(contaRil) = Val(StrEstr(2))
                            Libretto.LibStaz(contaStz).ZenPtoRil(contaRil) = Val(StrEstr(0))
                            Libretto.LibStaz(contaStz).AzimPtoRil(contaRil) = Val(StrEstr(1))
                        End If

                End Select
            Loop
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            s1.Dispose()
            Return False
        End Try

        ' The title and notes come from the Titolo argument, since this format has no job record.
        Libretto.Titolo = sTit
        Libretto.Annotazioni = "Importazione file in formato " & sTit
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        s1.Close()
        s1.Dispose()
        ' Only contaStz and contaRil change in this importer, and contaRil is positive only after
        ' a station, so this check in effect tests whether any STN record was read.
        If contaStz = 0 And contaRil = 0 And contaGps = 0 And contaAltri = 0 And contaXYZ = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Else
            Return True
        End If
    End Function

End Class
