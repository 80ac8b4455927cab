' Moves survey points between text files, an external converter and the SQLite tables reached
' through objconn, and hands grid coordinates back to the caller. Each method that touches the
' database opens objconn itself and closes it before returning, so none of them expects an
' already-open connection. The two TAF readers slice fixed columns out of each line and rebuild
' the point name the same way. LeggeTAF_PregeoRTAA runs an external program and then passes its
' temp output to ImportaTAF_PregeoRTAA. The importers and AggiungiLatLon read the split fields
' from StrEstr after each call to estrai.
Imports Language

Partial Public Class frm_arch
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Imports only the lines of FileTAF whose first four columns equal NomeArch into a new table
    ''' of the same name. All inserts share one transaction, and the new table is then selected in
    ''' ListTabelle. If CreaNuovoArchivio fails, nothing is read or inserted.
    ''' </summary>
    Private Sub CaricaArchivioTAF(ByVal NomeArch As String, ByVal FileTAF As String)
        'Recupera coordinate punti dal file TAF
        Dim svol1 As String
        Dim strNomeArch As String

        Dim straltim As String
        Dim strY As String
        Dim strX As String
        Dim strquota As String
        Dim strNome As String
        Dim strNota As String
        Dim strPrec As String
        Dim strDigits As String
        Dim strMap As String
        Dim Riga As String

        ' The table has to exist before any INSERT is prepared, and a False result stops the
        ' import before the file is opened.
        If CreaNuovoArchivio(NomeArch) = False Then Exit Sub
        Dim strsql As String = ""
        Dim objCmd As New SQLite.SQLiteCommand(strsql, objconn)
        Dim tr As SQLite.SQLiteTransaction
        ' Encoding.Default reads the file with the system ANSI code page, not UTF-8, so accented
        ' notes keep their characters.
        Dim Fp1 As System.IO.StreamReader = New System.IO.StreamReader(FileTAF, System.Text.Encoding.Default)
        Try
            objconn.Open()
            ' Opening the transaction on the same connection lets all the row inserts be committed
            ' together instead of one write per row.
            tr = objconn.BeginTransaction
            Do Until Fp1.EndOfStream
                Riga = Fp1.ReadLine()

                ' Only lines whose first four columns, trimmed, equal NomeArch exactly are
                ' imported; all others are skipped without a message.
                strNomeArch = Trim(Mid(Riga, 1, 4))
                If strNomeArch = NomeArch Then

                    svol1 = strNomeArch
                    straltim = Trim(Mid(Riga, 5, 1))
                    strMap = Trim(Mid(Riga, 6, 6))
                    strDigits = Trim(Mid(Riga, 12, 1))
                    ' An empty column 12 becomes "0", so the map code below always gets one
                    ' trailing digit.
                    If strDigits = "" Then strDigits = "0"
                    strPrec = Trim(Mid(Riga, 14, 4))
                    ' A one-character value in columns 14–17 is padded to two, so "5" becomes "05"
                    ' and the name starts "PF05/".
                    If Len(strPrec) = 1 Then
                        strPrec = "0" & strPrec
                    End If

                    strNome = "PF" & strPrec & "/"

                    ' The map code from columns 6–11 is made four characters long by padding to
                    ' three and appending the digit. For example, "7" with digit "0" gives "0070",
                    ' and "45" with "2" gives "0452". Codes of length 5 or 6 fall through
                    ' unchanged and get no digit.
                    If Len(strMap) = 1 Then
                        strMap = "00" & strMap & strDigits
                    ElseIf Len(strMap) = 2 Then
                        strMap = "0" & strMap & strDigits
                    ElseIf Len(strMap) = 3 Then
                        strMap = strMap & strDigits
                    ElseIf Len(strMap) = 4 Then
                        ' A four-digit code from 10 to 17 has its first two digits replaced by the
                        ' letters A to H, so "1203" with digit "5" gives "C035". Once the code
                        ' starts with a letter no later test can match, so at most one branch
                        ' applies. A four-character code outside 10–17 is kept as it is, without
                        ' the digit.
                        If strMap.StartsWith("10") Then
                            strMap = "A" & Mid(strMap, 3) & strDigits
                        End If
                        If strMap.StartsWith("11") Then
                            strMap = "B" & Mid(strMap, 3) & strDigits
                        End If
                        If strMap.StartsWith("12") Then
                            strMap = "C" & Mid(strMap, 3) & strDigits
                        End If
                        If strMap.StartsWith("13") Then
                            strMap = "D" & Mid(strMap, 3) & strDigits
                        End If
                        If strMap.StartsWith("14") Then
                            strMap = "E" & Mid(strMap, 3) & strDigits
                        End If
                        If strMap.StartsWith("15") Then
                            strMap = "F" & Mid(strMap, 3) & strDigits
                        End If
                        If strMap.StartsWith("16") Then
                            strMap = "G" & Mid(strMap, 3) & strDigits
                        End If
                        If strMap.StartsWith("17") Then
                            strMap = "H" & Mid(strMap, 3) & strDigits
                        End If
                    End If

                    ' With prefix "PF05/", map "C035", archive "B001" and column 5 "X", the name
                    ' is "PF05/C035/B001X", upper-cased on the next line.
                    strNome = strNome & strMap & "/" & svol1 & straltim
                    strNome = UCase(strNome)

                    ' Columns 30–100 hold the note; columns 165–235, when not blank, are appended
                    ' to it as ";altimetrico = …".
                    strNota = Trim(Mid(Riga, 30, 71))
                    strquota = Trim(Mid(Riga, 165, 71))
                    If strquota <> "" Then strNota = strNota & ";altimetrico = " & strquota
                    If strNota = "" Then strNota = "nn"

                    strX = Trim(Mid(Riga, 102, 13))
                    strY = Trim(Mid(Riga, 115, 13))
                    ' strquota now takes everything from column 245 on, as the height stored in
                    ' cz. The 165–235 value was only used in the note.
                    strquota = Trim(Mid(Riga, 245))

                    strPrec = Trim(Mid(Riga, 127, 3))
                    ' strMap is reused for columns 19–24, stored in the nota field with the
                    ' "Particella : " prefix.
                    strMap = Trim(Mid(Riga, 19, 6))

                    If strY = "" Then strY = "0"
                    If strX = "" Then strX = "0"
                    If strquota = "" Then strquota = "0"
                    ' Blank coordinates and height become "0", and a blank precision in columns
                    ' 127–129 defaults to "50".
                    If strPrec = "" Then strPrec = "50"

                    strMap = "Particella : " & strMap

                    ' Apostrophes in the note become spaces before the note is stored.
                    strNota = strNota.Replace("'", " ")
                    ' strNome always starts with "PF", so only the coordinate test can skip a
                    ' line. A point whose X and Y both read 0 under Val, including blank ones, is
                    ' not inserted.
                    If strNome <> "" And (Val(strY) <> 0 Or Val(strX) <> 0) Then
                        strsql = "INSERT INTO [" & NomeArch.Replace("]", "]]") & "] " _
                        & "(nome,cx,cy,cz,descr,nota,prec) " _
                        & "values(@nome,@cx,@cy,@cz,@descr,@nota,@prec)"

                        ' A fresh command is built for every row, so parameters from the previous
                        ' row never carry over.
                        objCmd = New SQLite.SQLiteCommand(strsql, objconn)
                        objCmd.Parameters.AddWithValue("@nome", strNome)
                        ' cx receives the value from columns 115–127 (strY) and cy the one from
                        ' columns 102–114 (strX).
                        objCmd.Parameters.AddWithValue("@cx", strY)
                        objCmd.Parameters.AddWithValue("@cy", strX)
                        objCmd.Parameters.AddWithValue("@cz", strquota)
                        objCmd.Parameters.AddWithValue("@descr", strNota)
                        objCmd.Parameters.AddWithValue("@nota", strMap)
                        objCmd.Parameters.AddWithValue("@prec", strPrec)
                        ' A failed insert, for example a duplicate or a constraint error, shows a
                        ' message and the loop goes on. The rows that succeeded are still
                        ' committed.
                        Try
                            objCmd.ExecuteNonQuery()
                        Catch ex As Exception
                            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato nell'aggiunta del punto", striLingua, "TabMsg") & vbCrLf & ex.Message, _
                                       Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), _
                                       MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End Try
                    End If
                End If
            Loop
            ' The commit is reached only if the loop finishes without an unhandled exception.
            ' Otherwise Finally just closes the connection and the file.
            tr.Commit()
            tr.Dispose()
            objconn.Close()
            objCmd.Dispose()
        Finally
            objconn.Close()
            If Not Fp1 Is Nothing Then Fp1.Dispose()
        End Try

        ' Adding and selecting the table name runs only when the import block did not throw.
        ListTabelle.Items.Add(NomeArch)
        ListTabelle.SelectedIndex = ListTabelle.Items.Count - 1

        TxtNomeArch.Text = ""
    End Sub

    ''' <summary>
    ''' Replaces the latitude, longitude and height of the first selected grid row with a position
    ''' returned by the map helper, and saves the row through UpdateRecord.
    ''' </summary>
    Private Sub CoordByGoogle()
        Dim pos As Integer
        Dim PosSelect As Integer = -1
        Dim NumRow As Integer
        'determina quale riga è stata selezionata
        NumRow = GridPunti.RowCount
        ' Rows are scanned from the top, and the first row with nome, lat, longi or qt selected is
        ' used. Selections in other columns are ignored.
        For pos = 1 To NumRow
            If GridPunti.Rows(pos - 1).Cells("nome").Selected = True _
            Or GridPunti.Rows(pos - 1).Cells("lat").Selected = True _
            Or GridPunti.Rows(pos - 1).Cells("longi").Selected = True _
            Or GridPunti.Rows(pos - 1).Cells("qt").Selected = True Then
                PosSelect = pos - 1
                Exit For
            End If
        Next
        ' With no matching selection, the method returns before the map helper is created.
        If PosSelect < 0 Then Exit Sub
        Dim calc As New CalcGPS
        Dim latY, longX, quot As Double
        Dim NameSql As String
        ' The helper receives the resource and temp folders and the two map keys. When
        ' CoordinateDaMappa returns False, the grid and the database stay unchanged.
        Dim oMap As New MappeN.ClsMappeN(ThpResDir, ThpTempDir, KeyGoog, KeyBing)
        If oMap.CoordinateDaMappa(latY, longX, quot) Then
            ' The map values go through RadToDeg before being shown, so the grid holds the
            ' converted form in lat and longi.
            GridPunti.Rows(PosSelect).Cells("lat").Value = calc.RadToDeg(latY, 3)
            GridPunti.Rows(PosSelect).Cells("longi").Value = calc.RadToDeg(longX, 3)
            ' The height is written with "." as the decimal mark whatever the current culture.
            GridPunti.Rows(PosSelect).Cells("qt").Value = quot.ToString.Trim.Replace(",", ".")
            GridPunti.Rows(PosSelect).Cells("datum").Value = "WGS84"
            NameSql = GridPunti.Rows(PosSelect).Cells("nome").Value
            ' NomeModif is set to the row's name before UpdateRecord, which receives the same name
            ' and the row index.
            NomeModif = NameSql
            Call UpdateRecord(NameSql, PosSelect)
        End If
        calc = Nothing
    End Sub

    ''' <summary>
    ''' Writes the rows whose nome cell is selected to the temp file FileEsp, one line per point,
    ''' then closes the form. The selected rows travel to the caller through that file.
    ''' </summary>
    Private Sub EsportaPuntiSelezionati()
        Dim punt As Integer
        ' Any selected cell passes this check, but only rows with the nome cell selected are
        ' written. A selection made only in other columns produces an empty file.
        If GridPunti.SelectedCells.Count = 0 Then
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Selezionare almeno un punto", striLingua, "TabMsg"),
                                               Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim calc As New CalcGPS
        Dim Riga As String
        Dim Separ As String

        ' FileEsp has a fixed name in ThpTempDir, and each export overwrites the previous one.
        FileEsp = ThpTempDir & "\imparch.tmp"

        ' Chr(1) is used as the field separator, so commas, semicolons and tabs inside
        ' descriptions do not split fields.
        Separ = Chr(1) 'carattere di separazione
        If System.IO.File.Exists(FileEsp) Then System.IO.File.Delete(FileEsp)
        Dim swOut As System.IO.StreamWriter = New System.IO.StreamWriter(FileEsp, False, System.Text.Encoding.Default)
        Try
            For punt = 1 To GridPunti.RowCount
                ' Rows are written in grid order, not in the order the cells were selected.
                If GridPunti.Rows(punt - 1).Cells("nome").Selected _
                Then
                    Riga = GridPunti.Rows(punt - 1).Cells("nome").Value _
                            & Separ _
                            & GridPunti.Rows(punt - 1).Cells("cx").Value _
                            & Separ _
                            & GridPunti.Rows(punt - 1).Cells("cy").Value _
                            & Separ _
                            & GridPunti.Rows(punt - 1).Cells("cz").Value _
                            & Separ _
                            & GridPunti.Rows(punt - 1).Cells("descr").Value
                    ' With OpExpLatLonGrid (the grid tab's box) checked, lat and longi (through DegToRad) and qt are added, with "." as
                    ' the decimal mark.
                    If OpExpLatLonGrid.Checked Then
                        Riga = Riga & Separ & calc.DegToRad(GridPunti.Rows(punt - 1).Cells("lat").Value.ToString).ToString.Replace(",", ".") _
                            & Separ & calc.DegToRad(GridPunti.Rows(punt - 1).Cells("longi").Value.ToString).ToString.Replace(",", ".") _
                            & Separ & Val(GridPunti.Rows(punt - 1).Cells("qt").Value.ToString).ToString.Replace(",", ".")
                    End If
                    swOut.WriteLine(Riga)
                End If
            Next
            swOut.Close()
        Finally
            If Not swOut Is Nothing Then swOut.Dispose()
        End Try
        ' The form closes even when no row was written.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the first selected row's coordinates into CoordinateX/Y/Z and closes the form. Flag
    ''' decides whether the projected columns or the geographic ones are copied.
    ''' </summary>
    Private Sub EsportaCoordinate()
        Dim punt As Short

        Dim calc As New CalcGPS
        Try
            For punt = 1 To GridPunti.RowCount
                ' Only the first row with nome, cx, cy or cz selected is used, and later selected
                ' rows are ignored.
                If GridPunti.Rows(punt - 1).Cells("nome").Selected _
                Or GridPunti.Rows(punt - 1).Cells("cx").Selected _
                Or GridPunti.Rows(punt - 1).Cells("cy").Selected _
                Or GridPunti.Rows(punt - 1).Cells("cz").Selected _
                Then
                    ' Flag 2 takes cx/cy/cz through Val, and Flag 3 passes lat and longi through
                    ' DegToRad and takes qt through Val. Any other Flag leaves the Coordinate
                    ' fields as they were but still closes the form.
                    If Flag = 2 Then
                        CoordinateX = Val(GridPunti.Rows(punt - 1).Cells("cx").Value)
                        CoordinateY = Val(GridPunti.Rows(punt - 1).Cells("cy").Value)
                        CoordinateZ = Val(GridPunti.Rows(punt - 1).Cells("cz").Value)
                    ElseIf Flag = 3 Then
                        CoordinateX = calc.DegToRad(CStr(GridPunti.Rows(punt - 1).Cells("lat").Value))
                        CoordinateY = calc.DegToRad(CStr(GridPunti.Rows(punt - 1).Cells("longi").Value))
                        CoordinateZ = Val(GridPunti.Rows(punt - 1).Cells("qt").Value)
                    End If
                    ' Exit Sub after Close keeps the "select a point" message below for the case
                    ' where no row matched.
                    Me.Close()
                    Exit Sub
                End If
            Next
            ' This is reached only after scanning every row without a selection. The form stays
            ' open so the user can pick a row.
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Selezionare un punto dalla lista.", striLingua, "TabMsg"),
                                               Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nella lettura delle coordinate: ", striLingua, "TabMsg") & ex.Message,
                                               Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' A reading error also closes the form, so the caller finds the Coordinate fields in
            ' whatever state they had reached.
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Selects and scrolls to the first row whose name matches TxtFindPto, ignoring case and
    ''' surrounding spaces in the search box. If no row matches, it shows a message.
    ''' </summary>
    Private Sub CercaPunto()
        'cerca il punto nella griglia
        Dim punto As Integer

        GridPunti.ClearSelection()

        For punto = 1 To GridPunti.RowCount
            ' The comparison is for equality on the whole name, not a partial match, so "pf05"
            ' does not find "PF05/C035/B001X".
            If GridPunti.Rows(punto - 1).Cells("nome").Value.ToString.ToUpper = TxtFindPto.Text.Trim.ToUpper Then
                GridPunti.Rows(punto - 1).Cells("nome").Selected = True
                ' Making the row the first displayed one brings it into view even when the grid is
                ' scrolled elsewhere.
                GridPunti.FirstDisplayedScrollingRowIndex = punto - 1
                Exit For
            End If
        Next
        ' When the loop ends without Exit For, punto is RowCount + 1. On an empty grid it is 1
        ' against 0, so the message also appears there.
        If punto > GridPunti.RowCount Then
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Punto non trovato", striLingua, "TabMsg"),
                                               Lingue.ModGlobalTranslate.TradGlob.Traduci("Cerca punto", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Sets lat, longi, qt and datum in Tabella from a tab-separated file, matching rows by name.
    ''' When CalcNew is True it reloads the grid and runs CalcolaWGS84_PF with DiffMax.
    ''' </summary>
    Private Sub AggiungiLatLon(ByVal FileGPS As String, ByVal Tabella As String, ByVal CalcNew As Boolean, ByVal DiffMax As Single)
        ' aggiorna nome, coordinate e field
        Dim Riga As String
        Dim lat As Double
        Dim longi As Double
        Dim calc As New CalcGPS
        Dim tr As SQLite.SQLiteTransaction
        Dim Condiz As String

        Dim Fp1 As System.IO.StreamReader = New System.IO.StreamReader(FileGPS, System.Text.Encoding.Default)
        Try
            objconn.Open()

            ' All updates run in one transaction, committed only if the whole file is read without
            ' error.
            tr = objconn.BeginTransaction
            Do Until Fp1.EndOfStream
                Riga = Fp1.ReadLine
                ' A line is used only when estrai returns at least 3 and its first field is longer
                ' than 15 characters. The name is cut to its first 15 characters and trimmed, so
                ' shorter first fields are skipped.
                If estrai(vbTab, Riga) >= 3 And StrEstr(0).Length > 15 Then
                    StrEstr(0) = StrEstr(0).Substring(0, 15).Trim
                    ' The cut name has to contain the table name somewhere, not just start with
                    ' it.
                    If StrEstr(0).IndexOf(Tabella) >= 0 Then
                        ' Field 2 is the latitude and field 1 the longitude, in degrees. Commas
                        ' become dots because Val reads only ".", so "11,5" gives 11.5 and then
                        ' 11.5 × π / 180 ≈ 0.2007 radians.
                        lat = Val(StrEstr(2).Replace(",", ".")) * Math.PI / 180
                        longi = Val(StrEstr(1).Replace(",", ".")) * Math.PI / 180
                        Condiz = "UPDATE [" & Tabella.Replace("]", "]]") & "] SET lat=@lat1, longi=@longi1, qt=@qt1, datum=@datum1 WHERE nome=@nomemodif"
                        Using objCmd As SQLite.SQLiteCommand = New SQLite.SQLiteCommand(Condiz, objconn)
                            objCmd.CommandType = CommandType.Text
                            ' The radians go through RadToDeg with 2 before being stored, in the
                            ' same way CoordByGoogle fills the grid.
                            objCmd.Parameters.AddWithValue("@lat1", calc.RadToDeg(lat, 2))
                            objCmd.Parameters.AddWithValue("@longi1", calc.RadToDeg(longi, 2))
                            ' qt is always set to "0.00" and datum to "WGS84"; the file supplies
                            ' no height.
                            objCmd.Parameters.AddWithValue("@qt1", "0.00")
                            objCmd.Parameters.AddWithValue("@datum1", "WGS84")
                            ' A name with no row in the table updates nothing and raises no error.
                            objCmd.Parameters.AddWithValue("@nomemodif", StrEstr(0))
                            objCmd.ExecuteNonQuery()
                        End Using
                    End If
                End If

            Loop

            tr.Commit()
            tr.Dispose()
            objconn.Close()

            ' The grid is reloaded from the table before CalcolaWGS84_PF, so the calculation sees
            ' the values just committed.
            If CalcNew Then
                PopolaGrigliaPunti(Tabella)
                GridPunti.Refresh()
                CalcolaWGS84_PF(DiffMax)
            End If
        Catch ex As Exception
            ' On any error the uncommitted updates are not saved; the message, connection close
            ' and file close follow.
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato nell'aggiornamento dell'archivio", striLingua, "TabMsg") & vbCrLf & ex.Message, _
                           Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), _
                           MessageBoxButtons.OK, MessageBoxIcon.Warning)
            objconn.Close()
            Fp1.Close()
            Fp1.Dispose()
            calc = Nothing
        Finally
            If Not Fp1 Is Nothing Then Fp1.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the external converter on FileTAF_RTAA for the code CodeCom and waits for it. If the
    ''' converter leaves its output file, that file is imported as the table "RTAA" &amp; CodeCom.
    ''' </summary>
    Private Sub LeggeTAF_PregeoRTAA(ByVal CodeCom As String, ByVal FileTAF_RTAA As String)
        Try
            Dim psi = New System.Diagnostics.Process
            psi.StartInfo.FileName = "ImpTafRTAA.exe"
            psi.StartInfo.UseShellExecute = True
            ' One quoted argument, so spaces and the "\" of the paths reach the program unchanged.
            psi.StartInfo.Arguments = """ 1" & "~" & FileTAF_RTAA & "~" & CodeCom & "~" & ThpTempDir & "\archrtaa.tmp"""
            psi.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            ' Deleting the previous output first means a run that writes nothing is not mistaken
            ' for a fresh result.
            If System.IO.File.Exists(ThpTempDir & "\archrtaa.tmp") Then System.IO.File.Delete(ThpTempDir & "\archrtaa.tmp")
            psi.Start()
            ' WaitForExit blocks the form until the converter ends, so the output file is complete
            ' before it is read.
            psi.WaitForExit()
            psi.Dispose()
            ' No output file means no import and no message.
            If System.IO.File.Exists(ThpTempDir & "\archrtaa.tmp") Then
                ' The table name gets the "RTAA" prefix, so code "123" is imported into "RTAA123".
                CodeCom = "RTAA" & CodeCom
                ImportaTAF_PregeoRTAA(CodeCom, ThpTempDir & "\archrtaa.tmp")
            End If
        Catch ex As Exception
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato nell'importazione dell'archivio TAF", striLingua, "TabMsg") & vbCrLf & ex.Message,
                           Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                           MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        Try
            ' Focus is handed back to the window titled by the "AppName" setting, and any failure
            ' of AppActivate is ignored.
            AppActivate(ConfigLib.ConfigManager.GetSetting("AppName", "Drasanex"))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates table NomeArch and inserts one point for each semicolon-separated line of FileDati
    ''' whose first field is not empty, then selects the table in ListTabelle.
    ''' </summary>
    Private Sub ImportaTAF_PregeoRTAA(ByVal NomeArch As String, ByVal FileDati As String)
        ' As in CaricaArchivioTAF, the table must be created first, and a failure ends the method.
        If CreaNuovoArchivio(NomeArch) = False Then Exit Sub

        Dim strsql As String = ""
        Dim objCmd As New SQLite.SQLiteCommand(strsql, objconn)
        Dim NumPto As String
        Dim riga As String
        Dim Fp1 As System.IO.StreamReader = New System.IO.StreamReader(FileDati, System.Text.Encoding.Default)
        Try
            objconn.Open()
            ' There is no transaction here, so each insert is written on its own.
            Do Until Fp1.EndOfStream
                riga = Fp1.ReadLine
                NumPto = estrai(";", riga)
                'Codice-Nota-Est-Nord
                If StrEstr(0) <> "" Then
                    ' Fields map as: 0 nome, 1 nota, 2 cx, 3 cy, 4 cz, 7 qt, 8 descr, 9 prec.
                    ' Fields 5 and 6 are not stored.
                    strsql = "INSERT INTO [" & NomeArch.Replace("]", "]]") & "] " _
                    & "(nome,cx,cy,cz,descr,nota,prec,qt) " _
                    & "values(@nome,@cx,@cy,@cz,@descr,@nota,@prec,@qt)"
                    objCmd = New SQLite.SQLiteCommand(strsql, objconn)
                    objCmd.Parameters.AddWithValue("@nome", StrEstr(0))
                    objCmd.Parameters.AddWithValue("@cx", StrEstr(2))
                    objCmd.Parameters.AddWithValue("@cy", StrEstr(3))
                    objCmd.Parameters.AddWithValue("@cz", StrEstr(4))
                    objCmd.Parameters.AddWithValue("@descr", StrEstr(8))
                    objCmd.Parameters.AddWithValue("@nota", StrEstr(1))
                    objCmd.Parameters.AddWithValue("@prec", StrEstr(9))
                    objCmd.Parameters.AddWithValue("@qt", StrEstr(7))
                    ' A failed row shows a message and the import goes on with the next line.
                    Try
                        objCmd.ExecuteNonQuery()
                    Catch ex As Exception
                        MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato nell'aggiunta del punto", striLingua, "TabMsg") & vbCrLf & ex.Message,
                                   Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                                   MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                End If
            Loop
            objconn.Close()
            objCmd.Dispose()
        Finally
            objconn.Close()
            If Not Fp1 Is Nothing Then Fp1.Dispose()
        End Try

        ' The table is listed and selected only when the import block did not throw.
        ListTabelle.Items.Add(NomeArch)
        ListTabelle.SelectedIndex = ListTabelle.Items.Count - 1

        TxtNomeArch.Text = ""
    End Sub

    ''' <summary>
    ''' Converts a TAF file, chosen in a dialog, into a text file, also chosen in a dialog, with one
    ''' "name;Y;X;height;note" line per input line. It uses the same column layout and name rules as
    ''' CaricaArchivioTAF but writes nothing to the database.
    ''' </summary>
    Private Sub CreaPuntiFileTAF()
        Dim FileTAF As String = ""
        Dim StrOri As String
        Dim StrDest As String
        Dim strNomeArch As String
        Dim straltim As String
        Dim strY As String
        Dim strX As String
        Dim strquota As String
        Dim strNome As String
        Dim strNota As String
        Dim strPrec As String
        Dim strDigits As String
        Dim strMap As String

        Using openTAFFileDialog As New OpenFileDialog()
            openTAFFileDialog.FileName = ""
            openTAFFileDialog.Filter = "File TAF (*.taf)|*.taf"
            openTAFFileDialog.FilterIndex = 0
            ' Cancelling either dialog leaves its path empty, and the method ends without writing.
            If openTAFFileDialog.ShowDialog() = DialogResult.OK Then
                FileTAF = openTAFFileDialog.FileName
            End If
        End Using

        StrDest = "" ' file di testo destinazione
        If FileTAF <> "" And System.IO.File.Exists(FileTAF) Then
            Dim saveTXTFileDialog As New SaveFileDialog
            Try
                saveTXTFileDialog.FileName = ""
                saveTXTFileDialog.Filter = "File di testo (*.txt)|*.txt"
                saveTXTFileDialog.FilterIndex = 0
                If saveTXTFileDialog.ShowDialog() = DialogResult.OK Then
                    StrDest = saveTXTFileDialog.FileName
                    Dim Fp1 As System.IO.StreamReader = New System.IO.StreamReader(FileTAF, System.Text.Encoding.Default)
                    Try
                        Dim StrByOrd As System.IO.StreamWriter = New System.IO.StreamWriter(StrDest, False, System.Text.Encoding.Default)
                        Try
                            Do Until Fp1.EndOfStream
                                StrOri = Fp1.ReadLine()

                                ' Unlike CaricaArchivioTAF, lines are not filtered by archive
                                ' code, so every line of the file is converted.
                                strNomeArch = Trim(Mid(StrOri, 1, 4))

                                straltim = Trim(Mid(StrOri, 5, 1))
                                strMap = Trim(Mid(StrOri, 6, 6))
                                strDigits = Trim(Mid(StrOri, 12, 1))
                                If strDigits = "" Then strDigits = "0"
                                strPrec = Trim(Mid(StrOri, 14, 4))
                                If Len(strPrec) = 1 Then
                                    strPrec = "0" & strPrec
                                End If

                                strNome = "PF" & strPrec & "/"

                                If Len(strMap) = 1 Then
                                    strMap = "00" & strMap & strDigits
                                ElseIf Len(strMap) = 2 Then
                                    strMap = "0" & strMap & strDigits
                                ElseIf Len(strMap) = 3 Then
                                    strMap = strMap & strDigits
                                ElseIf Len(strMap) = 4 Then
                                    If strMap.StartsWith("10") Then
                                        strMap = "A" & Mid(strMap, 3) & strDigits
                                    End If
                                    If strMap.StartsWith("11") Then
                                        strMap = "B" & Mid(strMap, 3) & strDigits
                                    End If
                                    If strMap.StartsWith("12") Then
                                        strMap = "C" & Mid(strMap, 3) & strDigits
                                    End If
                                    If strMap.StartsWith("13") Then
                                        strMap = "D" & Mid(strMap, 3) & strDigits
                                    End If
                                    If strMap.StartsWith("14") Then
                                        strMap = "E" & Mid(strMap, 3) & strDigits
                                    End If
                                    If strMap.StartsWith("15") Then
                                        strMap = "F" & Mid(strMap, 3) & strDigits
                                    End If
                                    If strMap.StartsWith("16") Then
                                        strMap = "G" & Mid(strMap, 3) & strDigits
                                    End If
                                    If strMap.StartsWith("17") Then
                                        strMap = "H" & Mid(strMap, 3) & strDigits
                                    End If
                                End If

                                strNome = strNome & strMap & "/" & strNomeArch & straltim
                                strNome = UCase(strNome)

                                strNota = Trim(Mid(StrOri, 30, 71))
                                strquota = Trim(Mid(StrOri, 165, 71))
                                If strquota <> "" Then strNota = strNota & ";altimetrico = " & strquota
                                If strNota = "" Then strNota = "nn"

                                strX = Trim(Mid(StrOri, 102, 13))
                                strY = Trim(Mid(StrOri, 115, 13))
                                strquota = Trim(Mid(StrOri, 245))

                                strPrec = Trim(Mid(StrOri, 127, 3))
                                strMap = Trim(Mid(StrOri, 19, 6))

                                If strY = "" Then strY = "0"
                                If strX = "" Then strX = "0"
                                If strquota = "" Then strquota = "0"
                                If strPrec = "" Then strPrec = "50"

                                strMap = "Particella : " & strMap

                                strNota = strNota.Replace("'", " ")
                                ' strNome always starts with "PF", so every line is written, even
                                ' one with zero coordinates.
                                If strNome <> "" Then
                                    ' Y (columns 115–127) comes before X (columns 102–114), in the
                                    ' same order CaricaArchivioTAF uses for cx and cy.
                                    StrOri = strNome & ";" & strY & ";" & strX & ";" & strquota & ";" & strNota
                                    StrByOrd.WriteLine(StrOri)
                                End If

                            Loop
                        Finally
                            If Not StrByOrd Is Nothing Then StrByOrd.Dispose()
                        End Try
                    Finally
                        If Not Fp1 Is Nothing Then Fp1.Dispose()
                    End Try
                End If
            Finally
                If Not saveTXTFileDialog Is Nothing Then saveTXTFileDialog.Dispose()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Dumps every row of the table selected in ListTabelle to a chosen file. Each row's values are
    ''' joined by Chr(1), with no header line.
    ''' </summary>
    Private Sub EsportaTabella()
        Using saveSQLFileDialog As New SaveFileDialog
            saveSQLFileDialog.FileName = ""
            saveSQLFileDialog.Filter = "Sqlite table (*.sql)|*.sql"
            saveSQLFileDialog.FilterIndex = 0
            If saveSQLFileDialog.ShowDialog() = DialogResult.OK Then
                Dim FileDest As String = saveSQLFileDialog.FileName

                Dim NomeTab As String = ListTabelle.Text
                ' An empty table name ends the method after the dialog is confirmed, and Using
                ' still disposes the dialog.
                If NomeTab.Trim = "" Then Exit Sub

                Try
                    objconn.Open()
                    ' The name is bracket-quoted, with "]" doubled, so names containing spaces or
                    ' "]" still form a valid query.
                    Using cmd As New SQLite.SQLiteCommand(String.Format("SELECT * FROM [{0}]", NomeTab.Replace("]", "]]")), objconn)
                        Using reader As SQLite.SQLiteDataReader = cmd.ExecuteReader
                            ' This StreamWriter uses its default UTF-8 encoding, unlike the
                            ' Encoding.Default used by the other writers here.
                            Using sw As New System.IO.StreamWriter(FileDest)
                                While reader.Read()
                                    Dim fields(reader.FieldCount - 1) As Object
                                    reader.GetValues(fields)
                                    ' String.Format turns Nothing and DBNull into empty text, so a
                                    ' null column leaves an empty field between two separators.
                                    Dim line As String = String.Join(Chr(1), Array.ConvertAll(fields, Function(value) String.Format("{0}", value)))
                                    sw.WriteLine(line)
                                End While
                            End Using
                        End Using
                    End Using
                    objconn.Close()
                Catch ex As Exception
                    MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore inaspettato nell'aggiornamento dell'archivio", striLingua, "TabMsg") & vbCrLf & ex.Message,
                                Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ' After a failure the connection is closed, and a partial output file may
                    ' remain on disk.
                    objconn.Close()
                    saveSQLFileDialog.Dispose()
                End Try
            End If
        End Using
    End Sub

End Class
