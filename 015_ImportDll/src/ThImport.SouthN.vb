' Imports a South series N instrument text file into the shared Libretto record and returns True
' when at least one station was read. Each line longer than ten characters is dispatched on its
' tag in the first eight columns. JOB sets the title, and STN opens a new station. SS, FS and BS
' open a new observed point under the current station. SD, HD and HV fill the angles and distance
' of that latest point, so a measurement line must follow its point line to land in the right
' slot.
Imports System.IO
Imports MediaDevices
Imports Language.Lingue
Imports Newtonsoft.Json
Imports System.Data.SQLite

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    Private Function Importa_South_N(ByVal FileStrum As String) As Boolean

        ' xOGG counts stations and diam counts points within the current station; both start at
        ' zero, so slot 0 of each array is never filled by a station or point.
        Dim xOGG As Short
        Dim yOGG As Short
        Dim diam As Short
        Dim xRif, yRif, Hist As Short

        Dim NomeLib As String
        Dim mStream As StreamReader
        Dim Rigo As String
        Dim StrTemp As String

        ' Every collection is reset to a single empty element, so nothing from an earlier import
        ' survives, and only the station list is filled by this format.
        Libretto.LibStaz = New LibrettoTPS(0) {}
        Libretto.LibGPS = New LibrettoGPS(0) {}
        Libretto.LibAllin = New LibrettoAllin(0) {}
        Libretto.LibLatLong = New LibrettoLatLong(0) {}
        Libretto.LibLivell = New LibrettoLivell(0) {}
        Libretto.LibXYZ = New LibrettoXYZ(0) {}
        Libretto.Inquadramenti = New LibrettoInquadramenti(0) {}


        'imposto il nome del libretto qualora non sia presente nel file
        NomeLib = "South serie N"

        'apro il file da leggere
        mStream = New StreamReader(FileStrum, GetFileEncoding(FileStrum))

        Try
            Do Until mStream.EndOfStream

                'estraggo la riga
                Rigo = mStream.ReadLine

                ' Short lines are skipped; the length check also guarantees Substring(0, 8) has
                ' enough characters.
                If Rigo.Length > 10 Then

                    'inizializzazione Select Case su Stringa
                    Select Case Rigo.Substring(0, 8).Trim.ToUpper
                        ' A JOB line with an empty name gives "Senza nome", while a file with no
                        ' JOB line keeps the default set above.
                        Case "JOB"

                            'estraggo il nome del libretto dalla prima riga del file
                            StrTemp = Mid(Rigo, 9)
                            StrTemp = Trim(StrTemp)

                            If Not StrTemp = "" Then NomeLib = StrTemp Else NomeLib = "Senza nome"

                        ' A new station resets diam, so the following point lines are numbered
                        ' again from 1 for this station.
                        Case "STN" 'estrazione dati stazione

                            'incremento del numero di stazioni
                            xOGG = xOGG + 1

                            'azzeramento del numero dei punti rilevati per la stazione
                            diam = 0

                            ReDim Preserve Libretto.LibStaz(xOGG)
                            ' The point-name array is created with only slot 0, so a station
                            ' without point lines still has a valid array.
                            ReDim Preserve Libretto.LibStaz(xOGG).NomePtoRil(diam)
                            ' Mid is 1-based, so column 9 onward is the comma-separated payload
                            ' after the tag field; StrEstr is read after estrai processes it.
                            StrTemp = Mid(Rigo, 9)
                            estrai(",", StrTemp, 3)

                            ' An empty station name aborts the whole import and closes the file
                            ' before returning False.
                            If StrEstr(0) = "" Then

                                MessageBox.Show(TradGlob.Traduci("Nome stazione non valido.", striLingua, "TabMsg"), TradGlob.Traduci("Errore sul file", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

                                mStream.Close()
                                mStream.Dispose()

                                Importa_South_N = False
                                Exit Function
                            End If

                            'estraggo nome e codice della stazione
                            Libretto.LibStaz(xOGG).NomeStaz = StrEstr(0)

                            'estraggo l'altezza dell'apparecchio
                            Libretto.LibStaz(xOGG).HStaz = Val(StrEstr(1))

                            'estraggo la descrizione della stazione
                            If Trim(StrEstr(2)) = "" Then StrEstr(2) = "stazione"
                            Libretto.LibStaz(xOGG).DescrStaz = StrEstr(2)

                        ' The description doubles as the point code in uppercase, with "nn" used
                        ' when it is empty.
                        Case "SS", "FS", "BS"

                            'incremento il punto rilevato
                            diam = diam + 1

                            ' All seven per-point arrays are grown together so the same index diam
                            ' addresses one point in each.
                            ReDim Preserve Libretto.LibStaz(xOGG).NomePtoRil(diam)
                            ReDim Preserve Libretto.LibStaz(xOGG).AzimPtoRil(diam)
                            ReDim Preserve Libretto.LibStaz(xOGG).ZenPtoRil(diam)
                            ReDim Preserve Libretto.LibStaz(xOGG).HPrPtoRil(diam)
                            ReDim Preserve Libretto.LibStaz(xOGG).DistPtoRil(diam)
                            ReDim Preserve Libretto.LibStaz(xOGG).DescrPtoRil(diam)
                            ReDim Preserve Libretto.LibStaz(xOGG).CodePtoRil(diam)

                            StrTemp = Mid(Rigo, 9)
                            estrai(",", StrTemp, 3)

                            If StrEstr(0) = "" Then StrEstr(0) = "non_valido"
                            Libretto.LibStaz(xOGG).NomePtoRil(diam) = StrEstr(0)
                            Libretto.LibStaz(xOGG).HPrPtoRil(diam) = Val(StrEstr(1))
                            If StrEstr(2) = "" Then StrEstr(2) = "nn"
                            Libretto.LibStaz(xOGG).DescrPtoRil(diam) = StrEstr(2)
                            Libretto.LibStaz(xOGG).CodePtoRil(diam) = StrEstr(2).ToUpper

                        Case "SD"
                            StrTemp = Mid(Rigo, 9)
                            estrai(",", StrTemp, 3)

                            ' Zenith, azimuth and slope distance are taken as read, in fields 0, 1
                            ' and 2.
                            Libretto.LibStaz(xOGG).ZenPtoRil(diam) = Val(StrEstr(0)) ' Zenith relativo
                            Libretto.LibStaz(xOGG).AzimPtoRil(diam) = Val(StrEstr(1)) ' Azimuth relativo
                            Libretto.LibStaz(xOGG).DistPtoRil(diam) = Val(StrEstr(2)) ' Distanza inclinata

                        ' In this record field 0 holds the height difference, field 1 the
                        ' horizontal distance and field 2 the azimuth. The code converts them to
                        ' slope distance and zenith.
                        Case "HD"
                            StrTemp = Mid(Rigo, 9)
                            estrai(",", StrTemp, 3)

                            Libretto.LibStaz(xOGG).ZenPtoRil(diam) = Val(StrEstr(0)) 'dislivello
                            Libretto.LibStaz(xOGG).AzimPtoRil(diam) = Val(StrEstr(2)) ' Azimuth relativo
                            Libretto.LibStaz(xOGG).DistPtoRil(diam) = Val(StrEstr(1)) ' Distanza inclinata

                            If Libretto.LibStaz(xOGG).DistPtoRil(diam) > 0 Then
                                ' The slope distance is the hypotenuse of the horizontal distance
                                ' and the height difference; for example, horizontal 30 and
                                ' difference 40 give 50.
                                Libretto.LibStaz(xOGG).DistPtoRil(diam) = Math.Sqrt((Libretto.LibStaz(xOGG).DistPtoRil(diam) ^ 2) + (Libretto.LibStaz(xOGG).ZenPtoRil(diam) ^ 2))
                            End If

                            If Libretto.LibStaz(xOGG).DistPtoRil(diam) > 0 Then
                                ' The zenith is acos(difference / slope) converted from radians to
                                ' gon with 200/pi; continuing the example, acos(40/50) = 0.6435
                                ' rad, which is about 40.97 gon.
                                Libretto.LibStaz(xOGG).ZenPtoRil(diam) = Math.Acos(Libretto.LibStaz(xOGG).ZenPtoRil(diam) / Libretto.LibStaz(xOGG).DistPtoRil(diam))
                                Libretto.LibStaz(xOGG).ZenPtoRil(diam) = Libretto.LibStaz(xOGG).ZenPtoRil(diam) * 200 / Math.PI
                            Else
                                ' A zero slope distance would divide by zero, so the zenith is set
                                ' to 0 instead.
                                Libretto.LibStaz(xOGG).ZenPtoRil(diam) = 0
                            End If

                        ' An angle-only record reads just two fields and stores a zero distance.
                        Case "HV"
                            StrTemp = Mid(Rigo, 9)
                            estrai(",", StrTemp, 2)
                            Libretto.LibStaz(xOGG).ZenPtoRil(diam) = Val(StrEstr(0))   ' Zenith relativo
                            Libretto.LibStaz(xOGG).AzimPtoRil(diam) = Val(StrEstr(1))  ' Azimuth relativo
                            Libretto.LibStaz(xOGG).DistPtoRil(diam) = 0 ' Distanza inclinata

                    End Select
                End If
            Loop
        Catch ex As Exception
            ' Any exception during reading shows the message, closes the file and returns False,
            ' leaving Libretto partly filled.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)

            Importa_South_N = False
            mStream.Close()
            Exit Function
        End Try

        'estraggo nome libretto e annotazioni
        Libretto.Titolo = NomeLib
        ' The title and date are set only after a loop that did not abort.
        Libretto.Annotazioni = "Importazione file in formato South serie N"

        'imposto la data del libretto
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        mStream.Close()
        mStream.Dispose()

        ' Only xOGG is incremented in this method, so the result is True exactly when at least one
        ' STN line was read.
        If xOGG = 0 And xRif = 0 And yRif = 0 And Hist = 0 And yOGG = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Importa_South_N = False
        Else
            Importa_South_N = True
        End If


    End Function

End Class
