' Runs a step-by-step wizard that picks a tablet reached through MediaDevices, one of its memories
' and a survey database, then copies that database and its SQLite side files into ThpTempDir. It
' can also copy the job's JPEG photos to a folder the user chooses. ProceduraGuidata brings the
' right panel forward for each step, and the value of Modo decides whether the last step lists
' projects or asks for a file name. ImportaFile depends on the selections made in those steps and
' matches them against ListLavoriCube. Before it deletes the side files, it has ConsolidaDataBase
' fold the write-ahead log into the main file.
Imports System.Data.SQLite
Imports System.IO
Imports System.Text.RegularExpressions
Imports ConfigLib.ConfigManager
Imports Language.Lingue.ModGlobalTranslate
Imports MediaDevices

Partial Public Class FrmCube
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves the wizard to step passo. Steps 2 and 3 move forward only when the previous list has a
    ''' selection; otherwise they show a warning and leave the current panel in front. Any other
    ''' step number does nothing.
    ''' </summary>
    Private Sub ProceduraGuidata(passo As Short)
        Select Case passo
            Case 1
                Panel1.BringToFront()
                ListaDevice()
                ' Only the wording changes here. With Modo 1 the instructions also offer importing
                ' the file directly. Any value other than 1 or 2 leaves the previous instruction
                ' text in place.
                If Modo = 1 Then
                    lbl_istruz.Text = TradGlob.TraduciDaMemoria("Seleziona la periferica (tablet) dove è installato Cube-a ¤ o importa direttamente il file")
                ElseIf Modo = 2 Then
                    lbl_istruz.Text = TradGlob.TraduciDaMemoria("Seleziona la periferica (tablet) dove è installato Cube-a")
                End If
            Case 2
                If ListaTablet.SelectedItems.Count = 0 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare una periferica dalla lista", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                Else
                    lbl_istruz.Text = TradGlob.TraduciDaMemoria("Seleziona la memoria principale della periferica (tablet)")
                    Panel2.BringToFront()
                    ListaDischi()
                End If
            Case 3
                If ListaMemorie.SelectedItems.Count = 0 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare una memoria dalla lista", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                Else
                    ' The branch chosen here decides the last panel. Modo 1 shows Panel3 with the
                    ' projects found by ListaLavori. Modo 2 shows Panel4 so the user can type a
                    ' file name.
                    If Modo = 1 Then
                        lbl_istruz.Text = TradGlob.TraduciDaMemoria("Seleziona il rilievo da importare ¤ ( N.B: il lavoro NON deve essere aperto su Cube-a )")
                        Panel3.BringToFront()
                        ListaLavori()
                    ElseIf Modo = 2 Then
                        lbl_istruz.Text = TradGlob.TraduciDaMemoria("Inserire il nome del file da utilizzare per il ricarico")
                        Panel4.BringToFront()
                    End If
                End If
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Returns True only when the project file has been written and consolidated. In that case
    ''' NomeFilePD holds the temp path and NomeLib holds the project name without its extension.
    ''' Exceptions from the device, the disk or the image copy are caught, shown to the user and
    ''' turned into False.
    ''' </summary>
    Private Function ImportaFile(ByRef NomeFilePD As String, ByRef NomeLib As String) As Boolean

        If Me.ListaRilievi.SelectedItems.Count = 0 Then
            MessageBox.Show(TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Cursor.Current = Cursors.WaitCursor
        Try
            Dim i As Short
            Dim stri As String
            ' First throws when no connected device has the FriendlyName selected in ListaTablet,
            ' for example after the tablet was unplugged. The Catch below then reports that as a
            ' download error.
            Using Con As MediaDevice = MediaDevice.GetDevices.First(Function(d)
                                                                        Return d.FriendlyName = Me.ListaTablet.SelectedItems(0).Text
                                                                    End Function)
                Dim ind As Short = -1

                ' The selected project is found by comparing names without regard to case, so
                ' "Rilievo.PD" matches "rilievo.pd". If no name matches, ind stays -1 and the
                ' method stops before anything is deleted or downloaded.
                For i = 0 To ListLavoriCube.GetUpperBound(0)
                    If ListLavoriCube(i).Name.ToLower = Me.ListaRilievi.SelectedItems(0).Text.ToLower Then
                        ind = i
                        Exit For
                    End If
                Next
                If ind = -1 Then
                    MessageBox.Show(TradGlob.Traduci("Selezionare il rilievo da importare", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                ' The old temp copy and its companion files are removed before connecting. A download that fails then
                ' cannot leave the previous project behind under the same name.
                For Each suf As String In {"", "-journal", "-shm", "-wal"}
                    If System.IO.File.Exists(ThpTempDir & "\cube_project.pd" & suf) Then
                        System.IO.File.Delete(ThpTempDir & "\cube_project.pd" & suf)
                    End If
                Next
                Con.Connect()

                Using m1 As MemoryStream = New MemoryStream
                    ' Each remote file is buffered whole in memory and only then written to disk.
                    ' A failed download therefore never creates a partly written local file.
                    Con.DownloadFile(ListLavoriCube(ind).FullName, m1)
                    Using Fso1 As FileStream = New FileStream(ThpTempDir & "\cube_project.pd", FileMode.Create, FileAccess.Write)
                        m1.WriteTo(Fso1)
                        NomeFilePD = ThpTempDir & "\cube_project.pd"
                        ' Only the first two cases of ".pd" are removed, so "Rilievo1.pd" becomes
                        ' "Rilievo1" while "Rilievo1.Pd" keeps its extension.
                        NomeLib = ListLavoriCube(ind).Name.Replace(".pd", "").Replace(".PD", "")
                        ' The -journal, -shm and -wal files are copied only if they exist on the
                        ' tablet. They sit next to the main file so that ConsolidaDataBase opens a
                        ' database with its pending changes.
                        If Con.FileExists(ListLavoriCube(ind).FullName & "-journal") Then
                            Using m2 As MemoryStream = New MemoryStream
                                Con.DownloadFile(ListLavoriCube(ind).FullName & "-journal", m2)
                                Using fs2 As FileStream = New FileStream(ThpTempDir & "\cube_project.pd-journal", FileMode.Create, FileAccess.Write)
                                    m2.WriteTo(fs2)
                                End Using
                            End Using
                        End If
                        If Con.FileExists(ListLavoriCube(ind).FullName & "-shm") Then
                            Using m3 As MemoryStream = New MemoryStream
                                Con.DownloadFile(ListLavoriCube(ind).FullName & "-shm", m3)
                                Using fs3 As FileStream = New FileStream(ThpTempDir & "\cube_project.pd-shm", FileMode.Create, FileAccess.Write)
                                    m3.WriteTo(fs3)
                                End Using
                            End Using
                        End If
                        If Con.FileExists(ListLavoriCube(ind).FullName & "-wal") Then
                            Using m4 As MemoryStream = New MemoryStream
                                Con.DownloadFile(ListLavoriCube(ind).FullName & "-wal", m4)
                                Using fs4 As FileStream = New FileStream(ThpTempDir & "\cube_project.pd-wal", FileMode.Create, FileAccess.Write)
                                    m4.WriteTo(fs4)
                                End Using
                            End Using
                        End If

                        If OpImpImg.Checked Then
                            '---- Importa IMG
                            stri = ListLavoriCube(ind).FullName
                            ' The photo folder is built from the project path by removing the file
                            ' name and replacing "Data" with "Photos". For example
                            ' "\...\Data\Job.pd" becomes "\...\Photos\". Every occurrence of
                            ' "Data" in the path is replaced.
                            stri = stri.Replace(ListLavoriCube(ind).Name, "")
                            stri = stri.Replace("Data", "Photos")
                            Dim lav = Con.GetDirectoryInfo(stri).EnumerateFiles("*.jpg", SearchOption.TopDirectoryOnly)

                            Dim filencd As String
                            Dim pattern As String = "\[.*?\]"
                            ' JobImgFolder is cleared first, so it stays empty when the folder has
                            ' no JPEG files or the user cancels the folder dialog.
                            JobImgFolder = ""
                            If lav.Count > 0 Then
                                Dim nomeFile As String
                                Using f As New FolderBrowserDialog
                                f.Description = TradGlob.Traduci("Seleziona la cartella dove archiviare le immagini", striLingua, "TabMsg")
                                If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                                    JobImgFolder = f.SelectedPath
                                    For Each it As MediaFileInfo In lav
                                        If it.Name.ToLower.EndsWith(".jpg") Then
                                            Using m As New MemoryStream
                                                Con.DownloadFile(it.FullName, m)
                                                ' Bracketed parts are removed first, then one
                                                ' leading "_", then one leading "o__". The order
                                                ' matters: "[12]_o__foto.jpg" becomes
                                                ' "_o__foto.jpg", then "o__foto.jpg", then
                                                ' "foto.jpg".
                                                nomeFile = Regex.Replace(it.Name, pattern, "")

                                                If nomeFile.StartsWith("_") Then
                                                    nomeFile = nomeFile.Substring(1)
                                                End If
                                                If nomeFile.StartsWith("o__") Then
                                                    nomeFile = nomeFile.Substring(3)
                                                End If

                                                filencd = JobImgFolder & "\" & nomeFile
                                                ' When a photo with the same name already exists, it
                                                ' is replaced only if the downloaded copy is larger.
                                                ' An equal or smaller download leaves the existing
                                                ' file untouched.
                                                If File.Exists(filencd) Then
                                                    Dim SL As System.IO.FileInfo = New System.IO.FileInfo(filencd)
                                                    If m.Length > SL.Length Then
                                                        File.Delete(filencd)
                                                        Using flimg = New FileStream(filencd, FileMode.Create, FileAccess.Write)
                                                            m.WriteTo(flimg)
                                                        End Using
                                                    End If
                                                Else
                                                    Using flimg = New FileStream(filencd, FileMode.Create, FileAccess.Write)
                                                        m.WriteTo(flimg)
                                                    End Using
                                                End If

                                            End Using
                                        End If
                                    Next
                                End If
                                End Using
                            End If
                        End If

                        Con.Disconnect()
                    End Using
                End Using
            End Using

            ' The side files must stay on disk until this checkpoint has run. The log pages in
            ' -wal are what it copies into cube_project.pd.
            If Not ConsolidaDataBase(NomeFilePD) Then
                Return False
            End If
            ' Once the checkpoint has succeeded, the main file holds the committed data, so the
            ' side copies are removed. The next import then starts without stale companions.
            If System.IO.File.Exists(ThpTempDir & "\cube_project.pd-journal") Then
                System.IO.File.Delete(ThpTempDir & "\cube_project.pd-journal")
            End If
            If System.IO.File.Exists(ThpTempDir & "\cube_project.pd-shm") Then
                System.IO.File.Delete(ThpTempDir & "\cube_project.pd-shm")
            End If
            If System.IO.File.Exists(ThpTempDir & "\cube_project.pd-wal") Then
                System.IO.File.Delete(ThpTempDir & "\cube_project.pd-wal")
            End If

            Return True
        Catch ex As Exception
            ' The wait cursor set at the start is reset only on this error path, before the
            ' message box appears.
            Cursor.Current = Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore nel download del lavoro ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Returns the color for theme slot TypeC (1 to 7), read from settings as an "R,G,B" string
    ''' with a built-in default. Any other slot gives black.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Short) As System.Drawing.Color
        Try
            Dim Str As String
            Dim Rosso, Verde, Blu As Short
            Select Case TypeC
                Case 1
                    Str = GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    Str = GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    Str = GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    Str = GetSetting("ClrTextLbl", "255,255,255")
                Case 5
                    Str = GetSetting("ClrTema", "67,151,29")
                Case 6
                    Str = GetSetting("ClrTemaScuro", "49,111,21")
                Case 7
                    Str = GetSetting("ClrScuro", "24,25,28")
                Case Else
                    Str = "0,0,0"
            End Select
            Str = Str.Trim
            ' The numbers between the first and last comma are parsed. For "218,222,230" the
            ' commas are at 3 and 7, so Rosso = "218", Verde = Substring(4, 3) = "222" and Blu =
            ' Substring(8) = "230".
            Rosso = CInt(Str.Substring(0, Str.IndexOf(",")))
            Verde = CInt(Str.Substring(Str.IndexOf(",") + 1, Str.LastIndexOf(",") - Str.IndexOf(",") - 1))
            Blu = CInt(Str.Substring(Str.LastIndexOf(",") + 1))
            ' A setting without a comma makes Substring throw, and a component outside 0–255 makes
            ' FromArgb throw. Both cases end in the Catch and return gray.
            Return Color.FromArgb(Rosso, Verde, Blu)
        Catch ex As Exception
            Return Color.Gray
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds both lists from FileCoord, reading with the system default encoding. ListOut
    ''' receives every raw line, and ListOutView gets one row per line.
    ''' </summary>
    Private Sub CaricaCoordinateDaTracciare()
        Me.ListOut.Items.Clear()
        Me.ListOutView.Items.Clear()

        Dim StrOut As String
        Dim valc As String
        Dim punti As Integer
        Using sr As StreamReader = New StreamReader(FileCoord, System.Text.Encoding.Default)
            While Not sr.EndOfStream
                StrOut = sr.ReadLine
                Me.ListOut.Items.Add(StrOut)
                valc = estrai(",", StrOut, 5)
                ' punti - 1 is the index of the row just added.
                punti += 1
                ' Each row takes elements 0 and 4 of StrEstr, which is read right after the estrai
                ' call on the same line. Element 0 becomes the row text and element 4 becomes its
                ' first subitem.
                Me.ListOutView.Items.Add(StrEstr(0))
                Me.ListOutView.Items(punti - 1).SubItems.Add(StrEstr(4))
            End While
        End Using
    End Sub

    Private Function ConsolidaDataBase(FileDb As String) As Boolean

        Dim strConn As String = "Data Source=" & FileDb & ";Version=3;"
        Try
            Using sqlConn As New SQLiteConnection(strConn)
                sqlConn.Open()
                Using sqlComm = New SQLiteCommand("PRAGMA wal_checkpoint(FULL);", sqlConn)
                    sqlComm.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore accesso al database ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Apertura file", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try

    End Function

End Class
