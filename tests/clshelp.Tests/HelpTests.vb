Imports System.IO
Imports Xunit
Imports cls_help

Public Class HelpTests
    ''' <summary>
    ''' The command database and help sources are read from the clshelp folder under the test
    ''' resources.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(TestHost.ResDir, "clshelp")

    Public Sub New()
        TestHost.Init()
    End Sub

    <Fact>
    Public Sub SearchesCommandsByKeyword()
        ' lista starts as Nothing; results are filled from index 1, and index 0 stays Nothing.
        Dim h As New cls_THelp With {.DrasanexDirRes = dir}
        Dim lista() As String = Nothing
        ' The search ignores case, so "DISEGNA" finds the descriptions containing "Disegna".
        h.CercaListaComandi("DISEGNA", lista)
        Assert.Equal({Nothing, "LINEA - Disegna una linea", "CERCHIO - Disegna un cerchio"}, lista)
        ' The command name is searched too; no match leaves the list as it was.
        h.CercaListaComandi("incol", lista)
        Assert.Equal({Nothing, "INCOLLA - Incolla gli oggetti copiati"}, lista)
        h.CercaListaComandi("nessuno", lista)
        Assert.Equal({Nothing, "INCOLLA - Incolla gli oggetti copiati"}, lista)
    End Sub

    <Fact>
    Public Sub GivesTheShortDescription()
        ' The name must match in full but in any case: "linea" finds LINEA and "LIN" doesn't. A
        ' folder without the database also gives "non trovato".
        Assert.Equal("Disegna una linea", New cls_THelp With {.DrasanexDirRes = dir}.DescrizioneComando("linea"))
        Assert.Equal("non trovato", New cls_THelp With {.DrasanexDirRes = dir}.DescrizioneComando("LIN"))
        Assert.Equal("non trovato", New cls_THelp With {.DrasanexDirRes = Path.Combine(dir, "Help")}.DescrizioneComando("LINEA"))
    End Sub

    <Fact>
    Public Sub ShowsTheCommandInformation()
        Dim seen As frm_infoCMD = Nothing, texts As String() = Nothing
        ' OnNextForm runs the callback when the next form opens. The callback reads the form while
        ' it is open and then closes it.
        TestHost.OnNextForm(Sub(f)
                                seen = CType(f, frm_infoCMD)
                                texts = {"LblCMD", "lbl_pos", "LblDescr", "BtnVideo"}.Select(Function(n) f.Controls(n).Text).ToArray()
                                ' For BtnVideo the test records whether it is visible rather than
                                ' its text.
                                texts(3) = CStr(f.Controls("BtnVideo").Visible)
                                CType(f.Controls("BtnClose"), Button).PerformClick()
                            End Sub)
        Dim h As New cls_THelp With {.DrasanexDirRes = dir}
        h.InformazioniComando("linea", New Point(40, 30))
        Assert.Equal({"Comando : LINEA", "Barra Disegno > Linea",
                      "Disegna una linea tra due punti." & vbCrLf & "Indicare il primo e il secondo punto." & vbCrLf &
                      "Opzioni comando :" & vbCrLf & "Chiudi / Annulla", "False"}, texts)
        ' For LINEA an image was loaded, at 120 × 80, and the form was placed at the given point.
        Assert.True(seen.SiBmp)
        Assert.Equal(New Size(120, 80), seen.ImgCMD.Size)
        Assert.Equal(New Point(40, 30), seen.Location)

        TestHost.OnNextForm(Sub(f)
                                ' INCOLLA has a video and no image: LblVideo shows the path,
                                ' BtnVideo is visible and SiBmp is False.
                                texts = {f.Controls("LblDescr").Text, f.Controls("LblVideo").Text, CStr(f.Controls("BtnVideo").Visible), CStr(CType(f, frm_infoCMD).SiBmp)}
                                f.Close()
                            End Sub)
        h.InformazioniComando("Incolla", New Point(0, 0))
        ' A blank long description falls back to the short one.
        Assert.Equal({"Incolla gli oggetti copiati", "video/incolla.mp4", "True", "False"}, texts)
    End Sub

    <Fact>
    Public Sub RebuildsTheDatabaseFromTheCommandList()
        ' A fresh folder with an empty thphelp.db is created, so the rebuild starts from nothing.
        ' HelpSourceDir points at the command list and images.
        Dim work = Path.Combine(Path.GetTempPath(), "clshelp" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(work)
        File.WriteAllBytes(Path.Combine(work, "thphelp.db"), {})
        Try
            Dim h As New cls_THelp With {.DrasanexDirRes = work, .HelpSourceDir = Path.Combine(dir, "Help")}
            h.CreaDatabaseComandi()
            Assert.Equal("Disegna un cerchio", h.DescrizioneComando("CERCHIO"))
            Dim rows As New List(Of String)
            Using cn As New System.Data.SQLite.SQLiteConnection("Data Source=" & Path.Combine(work, "thphelp.db"))
                cn.Open()
                Using cmd As New System.Data.SQLite.SQLiteCommand("SELECT CMD, DESCRLONG, CAP, NOTE, VIDEO, length(IMAGE) FROM comandi", cn), rd = cmd.ExecuteReader()
                    While rd.Read()
                        rows.Add(String.Join("|", Enumerable.Range(0, 6).Select(Function(i) rd(i).ToString())))
                    End While
                End Using
            End Using
            ' Quotes undone, "~" made a line break, the image stored whole, NOTE left empty.
            Dim png = New FileInfo(Path.Combine(dir, "Help", "Immagini", "linea.png")).Length
            ' The columns are CMD, DESCRLONG, CAP, NOTE, VIDEO and the image length. LINEA's
            ' length equals the PNG file's size, and a row without an image gives an empty length.
            Assert.Equal({"LINEA|Disegna una linea tra due punti." & vbCrLf & "Indicare il primo e il secondo punto.|Disegno||nn|" & png,
                          "CERCHIO|Disegna un cerchio dato il centro e il raggio (""R"")|Disegno||nn|",
                          "INCOLLA||Modifica||video/incolla.mp4|"}, rows)
        Finally
            Directory.Delete(work, True)
        End Try
    End Sub

    <Fact>
    Public Sub AQuotedSemicolonStaysInItsField()
        Dim work = Path.Combine(Path.GetTempPath(), "clshelp" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(work, "Database"))
        File.WriteAllBytes(Path.Combine(work, "thphelp.db"), {})
        ' The long description is quoted because it contains a semicolon, and the last field is
        ' "nn".
        File.WriteAllText(Path.Combine(work, "Database", "comandi_drasanex.csv"), "Disegno;ARCO;;Barra Disegno > Arco;Disegna un arco;""Tre punti; inizio, medio, fine"";;;nn" & vbCrLf)
        Try
            ' HelpSourceDir is the work folder itself, so the command list is read from its
            ' Database subfolder.
            Call New cls_THelp With {.DrasanexDirRes = work, .HelpSourceDir = work}.CreaDatabaseComandi()
            Using cn As New System.Data.SQLite.SQLiteConnection("Data Source=" & Path.Combine(work, "thphelp.db"))
                cn.Open()
                Using cmd As New System.Data.SQLite.SQLiteCommand("SELECT DESCRLONG, VIDEO FROM comandi", cn), rd = cmd.ExecuteReader()
                    Assert.True(rd.Read())
                    ' The quoted field stays whole, and the fields after it keep their positions,
                    ' so VIDEO is "nn".
                    Assert.Equal({"Tre punti; inizio, medio, fine", "nn"}, {rd(0).ToString(), rd(1).ToString()})
                End Using
            End Using
        Finally
            Directory.Delete(work, True)
        End Try
    End Sub
End Class
