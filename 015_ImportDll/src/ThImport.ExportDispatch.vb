' Turns the form's survey data into instrument files, sends it back to field devices, and loads
' supporting data from disk. Both dispatchers read the name of the active format entry,
' ElencoFormati(FormatoAttivo), and call the matching Esporta_ writer with the target path.
' Exporting then only shows a translated confirmation. Reloading passes the written file to
' TrasmettiSuCOM or hands off to a device-specific routine. When a writer returns False, neither
' the message nor the transmission happens. The loaders fill shared form state: ListOut from the
' FileOut path and the Libretto reference-system settings from the FileSR path.
Option Strict Off
Option Explicit On

Imports System.IO
Imports MediaDevices
Imports System.Xml
Imports NorbeRix
Imports Language.Lingue

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Gives the user a way out after a failed download: it shows a help document, then offers to
    ''' save whatever arrived in TxtDatiCOM so it can be inspected or kept.
    ''' </summary>
    Private Sub ErroreScarico()
        Dim Fl As String


        ' Empty or whitespace-only received text means there is nothing to save, so neither the
        ' help nor the dialog is shown.
        If TxtDatiCOM.Text.Trim = "" Then Exit Sub
        Cursor.Current = Cursors.Default
        ' The help document lives in the machine-wide application data folder, so every user
        ' account reads the same copy.
        Fl = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Strumenti\errscarico.rtf"
        ' Without the help file only the help is skipped; the received text is still
        ' offered for saving.
        If System.IO.File.Exists(Fl) Then
        Using VisualEd As New ShowEditor
            VisualEd.ThpResDir = ThpResDir
            ' The editor call is modal inside the Using block, so the save dialog below only opens
            ' after the help window is closed and disposed.
            VisualEd.VisualizzaEditor(Fl, 6, Nothing, 0, 0)
            Cursor = Cursors.Default
        End Using
        End If
        Using SaveFileDialog1 As New SaveFileDialog
            SaveFileDialog1.FileName = ""
            SaveFileDialog1.Filter = "File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
            SaveFileDialog1.FilterIndex = 0
            If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The second argument False overwrites an existing file rather than appending. The
                ' text is written as Unicode (UTF-16), so characters received from the port
                ' survive whatever they are.
                Using MyStream As New StreamWriter(SaveFileDialog1.FileName, False, System.Text.Encoding.Unicode)
                    Dim riga As String = TxtDatiCOM.Text
                    MyStream.Write(riga)
                    MyStream.Close()
                End Using
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Maps the prefix "tps" to a namespace whose URI is also "tps", so XPath queries written as
    ''' "tps:Name" can find elements in that namespace. The manager is built on the document's own
    ''' NameTable so its atomized names match those of the nodes being queried.
    ''' </summary>
    Private Function GetNamespaceManager(ByVal xmlDoc As XmlDocument) As XmlNamespaceManager
        Dim manager As XmlNamespaceManager = New XmlNamespaceManager(xmlDoc.NameTable)
        manager.AddNamespace("tps", "tps")
        Return manager
    End Function
    ''' <summary>
    ''' Rebuilds ListOut from scratch with one list item per line of FileOut, in file order. An
    ''' empty file leaves the list empty.
    ''' </summary>
    Private Sub CaricaCoordinateDaTracciare()
        Dim _Stream As StreamReader

        Dim line As String
        ListOut.Items.Clear()


        ' The file is read with the system default ANSI code page rather than UTF-8. The reader is
        ' created before the Try, so if opening fails the exception leaves the method with the
        ' list already cleared and nothing to dispose.
        _Stream = New StreamReader(FileOut, System.Text.Encoding.Default)
        Try
            While Not _Stream.EndOfStream
                line = _Stream.ReadLine()
                ListOut.Items.Add(line)
            End While
        Finally
            ' Finally releases the file handle even when reading or adding an item throws.
            If Not _Stream Is Nothing Then _Stream.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Loads the GPS reference-system settings into Libretto from a plain text file holding one
    ''' value per line in a fixed order. A missing file leaves Libretto untouched.
    ''' </summary>
    Private Sub CaricaSistemaRiferimento()

        If Not File.Exists(FileSR) Then Exit Sub
        Using _Streamer As New StreamReader(FileSR, System.Text.Encoding.Default)
            ' Each pass consumes a block of 17 lines: four integer settings followed by thirteen
            ' real values. A file with several blocks leaves the last block's values in Libretto.
            While Not _Streamer.EndOfStream
                ' Convert.ToInt16 throws on text that is not a whole number in range (for example
                ' "2.0" or "40000"), and the exception escapes this method.
                Libretto.TipoTrasfGPS = Convert.ToInt16(_Streamer.ReadLine())
                Libretto.TipoAltiGPS = Convert.ToInt16(_Streamer.ReadLine())
                Libretto.RifGPS = Convert.ToInt16(_Streamer.ReadLine())
                Libretto.FusoUTM = Convert.ToInt16(_Streamer.ReadLine())
                ' Val parses the leading number with a period as decimal separator whatever the
                ' culture, ignoring trailing text. For example "0.9996" gives 0.9996, "1,5" gives
                ' 1 and "abc" gives 0, so a malformed real value silently becomes a wrong number
                ' instead of an error.
                Libretto.OndulMedia = Val(_Streamer.ReadLine())

                Libretto.FattScala = Val(_Streamer.ReadLine())
                Libretto.Traslazione.x = Val(_Streamer.ReadLine())
                Libretto.Traslazione.y = Val(_Streamer.ReadLine())
                Libretto.Traslazione.z = Val(_Streamer.ReadLine())
                ' The order of these reads is the file layout; inserting or removing a line shifts
                ' every later field.
                Libretto.Rotazione = Val(_Streamer.ReadLine())
                Libretto.Param1 = Val(_Streamer.ReadLine())
                Libretto.Param2 = Val(_Streamer.ReadLine())
                Libretto.Param3 = Val(_Streamer.ReadLine())
                Libretto.Param4 = Val(_Streamer.ReadLine())
                Libretto.Param5 = Val(_Streamer.ReadLine())
                Libretto.Param6 = Val(_Streamer.ReadLine())
                Libretto.Param7 = Val(_Streamer.ReadLine())

            End While
        End Using
    End Sub
    ''' <summary>
    ''' Writes the current data to FileStrum in the format currently selected and confirms success.
    ''' The Case labels must match the format names exactly, and several formats deliberately share
    ''' one writer.
    ''' </summary>
    Private Sub EsportaFileStrumentale(ByVal FileStrum As String)
        Select Case ElencoFormati(FormatoAttivo).NomeFormato
            Case "Sokkia formato SDR33 sdr"
                If Esporta_Sokkia_SDR33(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case "Sokkia formato SDR2x sdr"
                If Esporta_Sokkia_SDR2x(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case "Leica GSI codifica a 8 caratteri"
                If Esporta_LeicaGSI8(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Galileo TS, and later "Obsato formato GSI", are written with the same 16-character
            ' GSI writer as Leica.
            Case "Leica GSI codifica a 16 caratteri", "Galileo serie TS formato GSI"
                If Esporta_LeicaGSI16(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case "Pentax R100/300 (scarico diretto)"
                If Esporta_PentaxR100_300(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Nikon DTM 500/700 reuses the Pentax R100/300 writer, so both produce the same file
            ' layout.
            Case "Nikon DTM 500/700"

                If Esporta_PentaxR100_300(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case "Obsato formato GSI"

                If Esporta_LeicaGSI16(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                                "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case "Trimble, Geodat, Geotronics GEO"
                If Esporta_GeotronicsGEO(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case "Trimble serie 3600 (CU 600)"
                If Esporta_Trimble3600(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                         "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case "Sanding formato GSI"
                If Esporta_SandingGSI16(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)

            Case "Nikon Raw Data Format (estensione raw)"

                If Esporta_NikonRaw(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)

            Case "Nikon DTM formato MG"
                If Esporta_NikonMG(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)


            Case "MicroSurvey FieldGenius formato raw", "Obsato TPS R35 / R2Plus W (FieldGenius)"
                If Esporta_FieldGeniusRaw(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Both Land XML variants and, further down, Sanding SmartRTK are produced by the Leica
            ' HEXML writer. The only difference between the two Land XML names is which Case they
            ' hit.
            Case "Leica HEXML (estensione xml)", "Land XML (basi, stazioni, punti e grafica)"
                If Esporta_LeicaHEXML(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case "Land XML (basi, stazioni e punti)"
                If Esporta_LeicaHEXML(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case "Carlson SurvCE formato rw5", "Obsato TPS R35 / R2Plus W (SurvCE)"
                If Esporta_CarlsonRW5(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case "Trimble JobXML (misure e coordinate)"
                If Esporta_TrimbleXML(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case "Topcon Geopro formato mm3"
                If Esporta_TopconMM3(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case "Sanding SmartRTK xml"
                If Esporta_LeicaHEXML(FileStrum) Then System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("File strumentale creato con successo", striLingua, _
                                                                                      "TabMsg"), TradGlob.Traduci("Esporta su file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' Formats with no writer get a warning that names the configured format. The wording
            ' is the same text used by the reload dispatcher.
            Case Else
                System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("Operazione di ricarico non supportata per il formato dati configurato (", striLingua, _
                                                                                        "TabMsg") & ElencoFormati(FormatoAttivo).NomeFormato & ")", TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Select
    End Sub

    ''' <summary>
    ''' Reload works like export but, once the writer returns True, sends the written file to the
    ''' instrument with TrasmettiSuCOM. Formats such as Galileo TS, FieldGenius, Land XML, SurvCE,
    ''' JobXML and mm3 have writers in export but no Case here, so they end in the unsupported
    ''' warning.
    ''' </summary>
    Private Sub RicaricaSuStrumento(ByVal FileStrum As String)
        Select Case ElencoFormati(FormatoAttivo).NomeFormato
            Case "Sokkia formato SDR33 sdr"
                If Esporta_Sokkia_SDR33(FileStrum) Then TrasmettiSuCOM(FileStrum)
            Case "Sokkia formato SDR2x sdr"
                If Esporta_Sokkia_SDR2x(FileStrum) Then TrasmettiSuCOM(FileStrum)
            Case "Leica GSI codifica a 8 caratteri"
                If Esporta_LeicaGSI8(FileStrum) Then TrasmettiSuCOM(FileStrum)
            Case "Leica GSI codifica a 16 caratteri"
                If Esporta_LeicaGSI16(FileStrum) Then TrasmettiSuCOM(FileStrum)
            Case "Pentax R100/300 (scarico diretto)"
                If Esporta_PentaxR100_300(FileStrum) Then TrasmettiSuCOM(FileStrum)
            Case "Nikon DTM 500/700"
                If Esporta_PentaxR100_300(FileStrum) Then TrasmettiSuCOM(FileStrum)
            Case "Obsato formato GSI"
                If Esporta_LeicaGSI16(FileStrum) Then TrasmettiSuCOM(FileStrum)
            Case "Trimble, Geodat, Geotronics GEO"
                If Esporta_GeotronicsGEO(FileStrum) Then TrasmettiSuCOM(FileStrum)
            Case "Trimble serie 3600 (CU 600)"
                If Esporta_Trimble3600(FileStrum) Then TrasmettiSuCOM(FileStrum)
            Case "Sanding formato GSI"
                If Esporta_SandingGSI16(FileStrum) Then TrasmettiSuCOM(FileStrum)

            Case "Nikon Raw Data Format (estensione raw)"
                If Esporta_NikonRaw(FileStrum) Then TrasmettiSuCOM(FileStrum)
            Case "Nikon DTM formato MG"
                If Esporta_NikonMG(FileStrum) Then TrasmettiSuCOM(FileStrum)

            ' The Obsato TPS, Cube and XPad/GeoForce cases do not write FileStrum; they delegate
            ' to their own reload routines, which take no file argument.
            Case "Obsato TPS R15 / R1Plus / R2Plus S"
                RicaricaSuObsatoTPS()

            Case "Obsato TPS R25 / R2Plus L"
                RicaricaSuObsatoTPS()

            Case "Obsato Cube-a file PD"
                RicaricaSuCube()

            ' Geomax XPad and Leica GeoForce raw share the same reload routine.
            Case "Geomax XPad formato raw"
                RicaricaSuXPad()
            Case "Leica GeoForce formato raw"
                RicaricaSuXPad()


            ' Any other format name, including ones exported above, reports that reloading is
            ' unsupported and sends nothing.
            Case Else
                System.Windows.Forms.MessageBox.Show(TradGlob.Traduci("Operazione di ricarico non supportata per il formato dati configurato (", striLingua, _
                                                                                        "TabMsg") & ElencoFormati(FormatoAttivo).NomeFormato & ")", TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Select
    End Sub


End Class
