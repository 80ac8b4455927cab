' Builds a SQLite help archive of commands and reads it back for lookups. CreaDatabaseComandi
' reads a semicolon-separated source file from HelpSourceDir. It splits each row with estrai into
' the shared StrEstr array and inserts one row per command into a newly created comandi table in
' thphelp.db under DrasanexDirRes. Command images are stored there as blobs. CercaListaComandi,
' InformazioniComando and DescrizioneComando open the same file, read every row of comandi and do
' the matching in code rather than in SQL. Each public method first passes through
' GetDatabaseParam, which returns False when thphelp.db does not already exist, so even a rebuild
' needs an existing file.
Imports System.Data.SQLite
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Text

Public Class cls_THelp

	''' <summary>
	''' Folder that holds thphelp.db; every public method builds the database path from it, so it
	''' must be set before any call.
	''' </summary>
	Public Property DrasanexDirRes As String
	''' <summary>
	''' Folder holding Database\comandi_drasanex.csv and Immagini\, read by CreaDatabaseComandi.
	''' </summary>
	Public Property HelpSourceDir As String = "C:\Progetti\DrasanexNET_64\Help"
	''' <summary>
	''' Output buffer of estrai, overwritten on each call and read by CreaDatabaseComandi right
	''' after splitting a line.
	''' </summary>
	Private StrEstr() As String

	''' <summary>
	''' A quote toggles the inside-quotes state and the quotes themselves are kept, so 'a;"b;c";d'
	''' gives a, "b;c", d and returns 3; the caller strips the quotes later.
	''' </summary>
	Private Function estrai(cr As Char, StriTot As String) As Int16
		'---------------------------------------------------------------------------------
		' funzione di estrazione delle sottostringhe separate da <cr>
		'---------------------------------------------------------------------------------
		' A <cr> between double quotes stays in its field. Empty fields are kept, so "a;;c" still
		' yields three entries and the column positions stay aligned.
		Dim campi As New System.Collections.Generic.List(Of String)
		Dim inizio As Integer = 0
		Dim traVirgolette As Boolean = False
		For k As Integer = 0 To StriTot.Length - 1
			If StriTot(k) = """"c Then
				traVirgolette = Not traVirgolette
			ElseIf StriTot(k) = cr AndAlso Not traVirgolette Then
				campi.Add(StriTot.Substring(inizio, k - inizio))
				inizio = k + 1
			End If
		Next
		' The last field is added after the loop, so a line with no separator gives one entry and
		' an empty line gives one empty string.
		campi.Add(StriTot.Substring(inizio))
		StrEstr = campi.ToArray()
		Try
			' Above 32767 fields the Int16 conversion throws and 0 is returned, though StrEstr
			' still holds every field.
			estrai = Convert.ToInt16(StrEstr.GetUpperBound(0)) + 1
		Catch ex As Exception
			estrai = 0
		End Try

	End Function

	''' <summary>
	''' Fills StringaConn through ByRef and proves the file opens; returns False with no string when
	''' the file is missing, or after a warning when the open fails.
	''' </summary>
	Private Function GetDatabaseParam(ByRef StringaConn As String, FileDbHelp As String) As Boolean
		GetDatabaseParam = True
		If (Not System.IO.File.Exists(FileDbHelp)) Then
			Return False
		End If
		StringaConn = "Data Source=" & FileDbHelp & ";Version=3;"
		'
		' verifica accesso al database
		'
		Try
			Dim objCnn As SQLiteConnection = New SQLiteConnection(StringaConn)
			objCnn.Open()
			objCnn.Close()
			objCnn.Dispose()
		Catch ex As Exception
			MessageBox.Show("Errore accesso database " + ex.Message, "Accesso alla guida", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes and recreates the file, then creates the empty comandi table through objconn, which
	''' must point at the same file; the connection is left closed on both outcomes, so the caller
	''' reopens it.
	''' </summary>
	Private Function CreaNuovoArchivio(ByRef objconn As SQLiteConnection, FileDbHelp As String) As Boolean
		If File.Exists(FileDbHelp) Then File.Delete(FileDbHelp)
		' File.Create returns an open stream, and disposing it releases the handle before SQLite
		' opens the file.
		File.Create(FileDbHelp).Dispose()
		'
		Dim query = "CREATE TABLE [comandi] ([CMD] VARCHAR(20), [OPZIONI] TEXT, [MENU] TEXT, " & _
					"[DESCRSHORT] TEXT, [DESCRLONG] TEXT, [CAP] TEXT, [IMAGE] BLOB, " & _
					"[NOTE] TEXT, [VIDEO] TEXT)"
		Dim cmd As SQLiteCommand
		cmd = New SQLiteCommand(query, objconn)
		'
		Try
			objconn.Open()
			cmd.ExecuteNonQuery()
			objconn.Close()
			CreaNuovoArchivio = True
		Catch ex As Exception
			MessageBox.Show("Errore inaspettato nella creazione dell'archivio" & vbCrLf + ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			CreaNuovoArchivio = False
			objconn.Close()
		End Try

		cmd.Dispose()

	End Function
	''' <summary>
	''' A Bitmap built on a stream needs that stream for its lifetime, so the decoded image is
	''' copied into a second Bitmap and both the first bitmap and the stream can be disposed.
	''' </summary>
	Private Function BlobToImage(blob As Object) As Bitmap
		Dim mStream As New MemoryStream()
		Dim pData As Byte() = CType(blob, Byte())
		mStream.Write(pData, 0, pData.Length)

		Dim bmStream As New Bitmap(mStream, False)
		Dim bm As New Bitmap(bmStream)
		bmStream.Dispose()
		mStream.Dispose()
		Return bm
	End Function
	''' <summary>
	''' Reads the whole file into one array; the length is cast to Integer, so a file over 2 GB
	''' overflows the cast.
	''' </summary>
	Private Function ImageToBlob(filePath As String) As Byte()
		Dim fs As New FileStream(filePath, FileMode.Open, FileAccess.Read)

		Dim br As New BinaryReader(fs)

		Dim imgbyte As Byte() = br.ReadBytes(CType(fs.Length, Integer))

		br.Close()
		fs.Close()
		Return imgbyte
	End Function

	Public Sub CreaDatabaseComandi()
		'-------------------------------------------------------------------------------
		' creazione Archivio comandi per la guida
		'-------------------------------------------------------------------------------
		Dim FileDbHelp As String = DrasanexDirRes & "\thphelp.db"
		Dim StrConnessione As String = ""
		Dim i As Int16
		'
		' Se non esiste il file dei comandi allora esce
		'
		If (Not System.IO.File.Exists(HelpSourceDir & "\Database\comandi_drasanex.csv")) Then
			MessageBox.Show("Elenco comandi non trovato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			Exit Sub
		End If
		' esiste
		'
		If (GetDatabaseParam(StrConnessione, FileDbHelp)) Then

			' The wait cursor is reset after the read loop, which an insert error also reaches
			' through Exit While.
			Cursor.Current = Cursors.WaitCursor
			Dim objConn As SQLiteConnection
			Dim cmd As SQLiteCommand
			Using srcsv As StreamReader = New StreamReader(
			HelpSourceDir & "\Database\comandi_drasanex.csv", Encoding.Default)
				' creazione archivio
				'
				objConn = New SQLiteConnection(StrConnessione)
				If (Not CreaNuovoArchivio(objConn, FileDbHelp)) Then
					srcsv.Close()
					srcsv.Dispose()
					objConn.Dispose()
					Exit Sub
				End If
				'
				' riapertura archivio
				'
				objConn.Open()
				'
				' inserimento comandi
				Dim SQLInserisci As String
				SQLInserisci = ""
				' Created with empty text so that cmd exists for the final Dispose even when no
				' row is inserted.
				cmd = New SQLiteCommand(SQLInserisci, objConn)
				Dim stringa As String
				While Not srcsv.EndOfStream()
					stringa = srcsv.ReadLine

					' Splits on every semicolon outside quoted fields. The field count returned by
					' estrai is not used; the nine fields are taken from StrEstr after ReDim pads or
					' trims the row to indices 0-8.
					estrai(";"c, stringa)
					'
					ReDim Preserve StrEstr(8)
					'
					For i = 0 To 8
						'
						' sostituisce le "" sul file dei sorgenti con le " nel database
						'
						If IsNothing(StrEstr(i)) Then
							' ReDim Preserve pads short rows with Nothing, so each of the nine
							' fields becomes an empty string before string methods run on it.
							StrEstr(i) = ""
						End If
						' Example: '"say ""hi"""' loses its first and last quote to give 'say
						' ""hi""', and the doubled quotes then collapse to 'say "hi"'.
						If (StrEstr(i).StartsWith("""")) Then
							'
							' inizia con le " allora le elimina
							'
							StrEstr(i) = StrEstr(i).Substring(1)
						End If
						If (StrEstr(i).EndsWith("""")) Then
							'
							' finisce con le " allora le elimina
							'
							StrEstr(i) = StrEstr(i).Substring(0, StrEstr(i).Length - 1)
						End If
						StrEstr(i) = StrEstr(i).Replace("""""", """")
					Next i
					' sostituzione <cr>
					StrEstr(5) = StrEstr(5).Replace("~", vbCrLf)
					' StrEstr(0) capitolo di riferimento
					' StrEstr(1) comando
					' StrEstr(2) opzioni
					' StrEstr(3) voce menu
					' StrEstr(4) descrizione breve
					' StrEstr(5) descrizione lunga
					' StrEstr(6) nome file immagine
					' StrEstr(7) note
					' StrEstr(8) nome video

					If StrEstr(1).Trim <> "" Then
						' Only rows with a non-blank command field (index 1) reach here, so blank
						' lines and rows without a command are skipped silently.
						Try
							SQLInserisci = "INSERT INTO comandi(CMD,OPZIONI,MENU,DESCRSHORT,DESCRLONG,CAP,IMAGE,NOTE,VIDEO) " & _
									   "values(@cmd1, @opzioni1, @menu1, @descrshort1, @descrlong1, @cap1, @image1, @note1, @video1)"
							' A new command per row keeps the parameters of the previous row from
							' piling up on the same object.
							cmd.Dispose()
							cmd = New SQLiteCommand(SQLInserisci, objConn)
							cmd.CommandType = CommandType.Text
							cmd.Parameters.AddWithValue("@cmd1", StrEstr(1))
							cmd.Parameters.AddWithValue("@opzioni1", StrEstr(2))
							cmd.Parameters.AddWithValue("@menu1", StrEstr(3))
							cmd.Parameters.AddWithValue("@descrshort1", StrEstr(4))
							cmd.Parameters.AddWithValue("@descrlong1", StrEstr(5))
							' The CSV order differs from the table order: field 0, the chapter,
							' goes to CAP.
							cmd.Parameters.AddWithValue("@cap1", StrEstr(0))
							' NOTE is always written empty; field 7 of the row is not stored.
							cmd.Parameters.AddWithValue("@note1", "")
							cmd.Parameters.AddWithValue("@video1", StrEstr(8))
							' gestione immagine
							If System.IO.File.Exists(HelpSourceDir & "\Immagini\" & StrEstr(6)) Then
								' Typed as Binary so the bytes go into the BLOB column.
								cmd.Parameters.Add("@image1", System.Data.DbType.Binary).Value =
								ImageToBlob(HelpSourceDir & "\Immagini\" & StrEstr(6))
							Else
								cmd.Parameters.AddWithValue("@image1", Nothing)
							End If
							cmd.ExecuteNonQuery()
						Catch ex As Exception
							' No transaction is used, so rows inserted before the error stay in
							' the archive and reading stops here.
							MessageBox.Show(ex.Message + vbCrLf + "Controllare i dati inseriti e in particolare il comando che non può essere duplicato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
							objConn.Close()
							Exit While
						End Try

					End If
				End While
				Cursor.Current = Cursors.Default
			End Using

			objConn.Close()
			objConn.Dispose()

			cmd.Dispose()

		End If

	End Sub
	''' <summary>
	''' Case-insensitive substring search over short description and command joined by a space.
	''' Matches fill ListaComandi from index 1, and index 0 is never written. Two matches give an
	''' upper bound of 2. With no match or no database the array is left as passed in.
	''' </summary>
	Public Sub CercaListaComandi(ParolaChiave As String, ByRef ListaComandi() As String)
		'---------------------------------------------------------------------------------
		' cerca tra i comandi quelli che contengono nella descrizione breve la parola chiave
		'---------------------------------------------------------------------------------
		Dim FileDbHelp As String = DrasanexDirRes & "\thphelp.db"
		Dim StrConnessione As String = ""
		Dim count As Int16
		If Not (GetDatabaseParam(StrConnessione, FileDbHelp)) Then Exit Sub

		' Lowercasing both sides makes the match case-insensitive; an empty keyword matches every
		' row, since IndexOf("") is 0.
		ParolaChiave = ParolaChiave.ToLower

		Dim objConnection As SQLiteConnection
		objConnection = New SQLiteConnection(StrConnessione)
		objConnection.Open()

		Dim query = "select * from comandi"
		Dim objCmd = New SQLiteCommand(query, objConnection)
		Dim objDataReader As SQLiteDataReader = objCmd.ExecuteReader()
		count = 0
		While objDataReader.Read()
			If Not IsNothing(objDataReader("CMD")) And (Not IsNothing(objDataReader("DESCRSHORT"))) Then

				If CStr(objDataReader("DESCRSHORT") & " " & objDataReader("CMD")).ToLower.IndexOf(ParolaChiave) >= 0 Then
					count = count + 1
					' count is incremented before ReDim, which is why results start at index 1.
					ReDim Preserve ListaComandi(count)
					ListaComandi(count) = objDataReader("CMD") & " - " & objDataReader("DESCRSHORT")
				End If
			End If
		End While

		objDataReader.Close()
		objConnection.Close()
		objConnection.Dispose()
		objCmd.Dispose()

	End Sub


	''' <summary>
	''' Looks up the first row whose CMD equals the upper-cased argument. It builds the text from
	''' DESCRLONG, falling back to DESCRSHORT, and appends the options. It then shows frm_infoCMD
	''' modally at PosForm with the image and video name when present.
	''' </summary>
	Public Sub InformazioniComando(CMD As String, PosForm As System.Drawing.Point)
		'---------------------------------------------------------------------------------
		' stampa le informazioni riguardanti il comando
		' PosForm determina la posizione del form
		'---------------------------------------------------------------------------------
		Dim FileDbHelp As String = DrasanexDirRes & "\thphelp.db"
		Dim StrConnessione As String = ""
		Dim objConnection As SQLiteConnection
		Dim query As String
		Dim objCmd As SQLiteCommand
		Dim objDataReader As SQLiteDataReader
		Dim infocmd As String = ""
		Dim infoPos As String = ""
		Dim infoVideo As String = ""
		Dim bitmapComando = New Bitmap(1, 1)
		Dim siBmp As Boolean = False
		If (GetDatabaseParam(StrConnessione, FileDbHelp)) Then

			' The comparison is against the upper-cased argument, so a stored command must match
			' that exact text.
			CMD = CMD.ToUpper

			objConnection = New SQLiteConnection(StrConnessione)
			objConnection.Open()

			query = "select * from comandi"
			objCmd = New SQLiteCommand(query, objConnection)
			objDataReader = objCmd.ExecuteReader()
			While objDataReader.Read()
				If Not IsNothing(objDataReader("CMD")) And (Not IsNothing(objDataReader("DESCRSHORT"))) Then

					If objDataReader("CMD") = CMD Then
						infoPos = CStr(objDataReader("MENU"))
						If IsNothing(infoPos) Then infoPos = "(non previsto)"
						infocmd = CStr(objDataReader("DESCRLONG"))
						If IsNothing(infocmd) Then infocmd = CStr(objDataReader("DESCRSHORT"))
						If infocmd.Trim = "" Then infocmd = CStr(objDataReader("DESCRSHORT"))
						If Not IsNothing(objDataReader("OPZIONI")) Then
							If objDataReader("OPZIONI").ToString.Trim <> "" Then
								infocmd = infocmd & vbCrLf & "Opzioni comando :" & vbCrLf & objDataReader("OPZIONI")
							End If
						End If
						If Not IsDBNull(objDataReader("IMAGE")) Then

							bitmapComando = BlobToImage(objDataReader("IMAGE"))

							siBmp = True
						End If
						infoVideo = CStr(objDataReader("VIDEO"))
						If IsNothing(infoVideo) Then infoVideo = "nn"
						infoVideo = infoVideo.Trim
						' The first matching row wins; later rows with the same command are never
						' read.
						Exit While
					End If
				End If
			End While

			objDataReader.Close()
			objConnection.Close()
			objConnection.Dispose()
			objCmd.Dispose()
		End If

		' infocmd stays empty when the database is unavailable, when no row matches, and when both
		' descriptions of the matching row are empty, and all three get the same warning.
		If infocmd = "" Then
			MessageBox.Show("Comando non trovato. Provare con comando alternativo.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			Exit Sub
		End If
		' definizione form di informazione
		Dim dfrm = New frm_infoCMD()
		' Sizes the form to end 12 pixels to the right of and below the close button.
		dfrm.Width = dfrm.BtnClose.Left + dfrm.BtnClose.Width + 12
		dfrm.Height = dfrm.BtnClose.Top + dfrm.BtnClose.Height + 12
		dfrm.Location = PosForm
		dfrm.lbl_pos.Text = infoPos
		dfrm.LblCMD.Text = "Comando : " + CMD
		dfrm.LblDescr.Text = infocmd

		If siBmp Then
			dfrm.SiBmp = siBmp
			dfrm.ImgCMD = bitmapComando

		End If

		' "nn" marks a missing video, so the button appears only for a real, non-blank name.
		If infoVideo <> "nn" And infoVideo <> "" Then
			dfrm.LblVideo.Text = infoVideo
			dfrm.BtnVideo.Visible = True
		Else
			dfrm.BtnVideo.Visible = False
		End If

		dfrm.ShowDialog()
		' A form shown with ShowDialog is not disposed when closed, so it is released here.
		dfrm.Dispose()

	End Sub

	''' <summary>
	''' Runs the same full scan as InformazioniComando and returns DESCRSHORT of the first matching
	''' row, or "non trovato" when the database is unavailable or no row matches.
	''' </summary>
	Public Function DescrizioneComando(CMD As String) As String
		'---------------------------------------------------------------------------------
		' ritorna la descrizione breve relativa al comando
		'---------------------------------------------------------------------------------
		Dim FileDbHelp As String = DrasanexDirRes & "\thphelp.db"
		Dim StrConnessione As String = ""
		Dim objConnection As SQLiteConnection
		Dim query As String
		Dim objCmd As SQLiteCommand
		Dim objDataReader As SQLiteDataReader
		Dim infocmd As String = "non trovato"
		If Not (GetDatabaseParam(StrConnessione, FileDbHelp)) Then
			Return infocmd
		End If

		CMD = CMD.ToUpper

		objConnection = New SQLiteConnection(StrConnessione)
		objConnection.Open()

		query = "select * from comandi"
		objCmd = New SQLiteCommand(query, objConnection)
		objDataReader = objCmd.ExecuteReader()
		While objDataReader.Read()
			If Not IsNothing(objDataReader("CMD")) And (Not IsNothing(objDataReader("DESCRSHORT"))) Then

				If objDataReader("CMD") = CMD Then
					infocmd = objDataReader("DESCRSHORT")
					Exit While
				End If
			End If
		End While

		objDataReader.Close()
		objConnection.Close()
		objConnection.Dispose()
		objCmd.Dispose()

		DescrizioneComando = infocmd

	End Function

End Class
