Imports System.IO
Imports Xunit

''' <summary>The ASCII import wizards, each column labelled from its header menu.</summary>
Public Class AsciiWizardTests
    ''' <summary>
    ''' TestHost.Init sets up settings and the translator only on its first call, so calling it in
    ''' every constructor costs nothing after the first test and makes sure the forms below find the
    ''' translator ready.
    ''' </summary>
    Public Sub New()
        TestHost.Init()
    End Sub

    ''' <summary>
    ''' Sample files are found next to the test binaries, so the examples folder has to be copied
    ''' into the build output.
    ''' </summary>
    Private Shared ReadOnly Examples As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "examples")

    ''' <summary>Labels column col with the header menu's item, as a click on the header then on the item does.</summary>
    Private Shared Sub Label(f As Form, col As Integer, menuItem As String)
        ' The non-public ColClick field is set to the column as a Short, which takes the place of
        ' the header click; a renamed field or a value of another type makes this reflection call
        ' throw.
        f.GetType().GetField("ColClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(f, CShort(col))
        ' The menu item is taken from its non-public property and clicked, so its handler runs for
        ' the column just stored in ColClick; the field must be set before the click, never after.
        CType(f.GetType().GetProperty(menuItem, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), ToolStripMenuItem).PerformClick()
    End Sub

    <Fact>
    Public Sub PointsWizardMapsColumnsAndSkipsHeaderRows()
        ' WhenForm queues the scripted steps on a timer before ShowGuarded blocks in ShowDialog;
        ' they then run on the UI loop as soon as w is visible.
        Dim w As New FrmImpASCII_graf()
        WhenForm(Function(x) x Is w, Sub(x)
                                        Find(Of TextBox)(w, "txt_file").Text = Path.Combine(Examples, "punti_ascii.csv")
                                        Find(Of Button)(w, "btnAvanti").PerformClick()
                                        ' The three points expected below show that the rows set
                                        ' aside by this value give no entries.
                                        Find(Of TextBox)(w, "txt_riga").Text = "2"
                                        Find(Of Button)(w, "btnAvanti").PerformClick()
                                        ' Columns in another order than the file's: code, name, z, x, y, description.
                                        Dim items = {"NomePuntoToolStripMenuItem", "CoordinataYToolStripMenuItem", "CoordinataXToolStripMenuItem",
                                                     "CoordinataZToolStripMenuItem", "DescrizioneToolStripMenuItem", "CodiceToolStripMenuItem"}
                                        ' Column c gets items(c), so file column 1 becomes Y and
                                        ' column 2 becomes X; the asserts then show that values
                                        ' follow the label, not the file position.
                                        For c = 0 To 5
                                            Label(w, c, items(c))
                                        Next
                                        ' The last two Avanti clicks end the wizard, which closes
                                        ' the dialog and lets ShowGuarded return.
                                        Find(Of Button)(w, "btnAvanti").PerformClick()
                                        Find(Of Button)(w, "btnAvanti").PerformClick()
                                    End Sub)
        ' This blocks until the wizard closes, or until the one-minute guard closes every open
        ' window.
        ShowGuarded(w)
        Assert.False(w.Annulla)
        ' Each result array keeps an unused slot at index 0 (Nothing for text, 0 for numbers), so
        ' three points give arrays of length four.
        Assert.Equal({Nothing, "P1", "P2", "P3"}, w.NomiP)
        ' Arrays are compared element by element with exact Double equality, so 2000.25 must be
        ' parsed with no rounding.
        Assert.Equal({0, 2000.25, 2005, 1995.5}, w.Cx)
        Assert.Equal({0, 1000.5, 1010.75, 1020}, w.Cy)
        Assert.Equal({0, 100.1, 100.4, 99.95}, w.Cz)
        Assert.Equal({Nothing, "Spigolo muro", "Palo luce", "Tombino"}, w.Descr)
        Assert.Equal({Nothing, "CS", "PL", "TB"}, w.CodeP)
        ' Tipo is a Short, hence the 0S literal; a plain 0 would be an Integer and would not
        ' match.
        Assert.Equal(0S, w.Tipo)
    End Sub

    <Fact>
    Public Sub SectionWizardReadsStationsAndHeights()
        Dim w As New FrmImpASCII_sez()
        WhenForm(Function(x) x Is w, Sub(x)
                                        Find(Of TextBox)(w, "txt_file").Text = Path.Combine(Examples, "sezione.txt")
                                        Find(Of Button)(w, "btnAvanti").PerformClick()
                                        Find(Of RadioButton)(w, "op_sep2").Checked = True
                                        Find(Of Button)(w, "btnAvanti").PerformClick()
                                        ' Column 1 is labelled X and column 2 Y; the asserts read
                                        ' them back as the station (ProgP) and the height
                                        ' (QtProg).
                                        Dim items = {"NomePuntoToolStripMenuItem", "CoordinataXToolStripMenuItem", "CoordinataYToolStripMenuItem", "DescrizToolStripMenuItem"}
                                        For c = 0 To 3
                                            Label(w, c, items(c))
                                        Next
                                        Find(Of Button)(w, "btnAvanti").PerformClick()
                                        Find(Of Button)(w, "btnAvanti").PerformClick()
                                    End Sub)
        ShowGuarded(w)
        Assert.False(w.Annulla)
        Assert.Equal({Nothing, "A", "B", "C"}, w.NomiP)
        Assert.Equal({0, 0, 12.5, 25}, w.ProgP)
        ' QtProg holds Singles, so the expected array is typed Single through the F literals.
        Assert.Equal({0, 100.25F, 100.8F, 101.35F}, w.QtProg)
        Assert.Equal({Nothing, "Asse strada", "Ciglio", "Fosso"}, w.DescrP)
    End Sub

    <Fact>
    Public Sub SectionWizardFromRowZeroKeepsCommasInDescriptions()
        ' A GUID in the name keeps this file apart from files left by earlier runs.
        Dim file = Path.Combine(Path.GetTempPath(), "sez_" & Guid.NewGuid().ToString("N") & ".txt")
        ' Fields are split on ';' and the first description holds a comma; the test checks that
        ' the comma stays inside the description and does not start a new field.
        IO.File.WriteAllLines(file, {"A;0.00;100.25;Asse strada, lato sx", "B;12.50;100.80;Ciglio"})
        Dim w As New FrmImpASCII_sez()
        WhenForm(Function(x) x Is w, Sub(x)
                                        Find(Of TextBox)(w, "txt_file").Text = file
                                        Find(Of Button)(w, "btnAvanti").PerformClick()
                                        Find(Of RadioButton)(w, "op_sep2").Checked = True
                                        ' Row 0 makes the first line of the file data, so both
                                        ' lines are imported.
                                        Find(Of TextBox)(w, "txt_riga").Text = "0"
                                        Find(Of Button)(w, "btnAvanti").PerformClick()
                                        Dim items = {"NomePuntoToolStripMenuItem", "CoordinataXToolStripMenuItem", "CoordinataYToolStripMenuItem", "DescrizToolStripMenuItem"}
                                        For c = 0 To 3
                                            Label(w, c, items(c))
                                        Next
                                        Find(Of Button)(w, "btnAvanti").PerformClick()
                                        Find(Of Button)(w, "btnAvanti").PerformClick()
                                    End Sub)
        ShowGuarded(w)
        ' The file is deleted once the wizard closes and before the asserts, so a failing assert
        ' does not leave it behind.
        IO.File.Delete(file)
        Assert.False(w.Annulla)
        ' Two data lines give three slots, slot 0 unused.
        Assert.Equal({Nothing, "A", "B"}, w.NomiP)
        Assert.Equal({Nothing, "Asse strada, lato sx", "Ciglio"}, w.DescrP)
    End Sub
End Class
