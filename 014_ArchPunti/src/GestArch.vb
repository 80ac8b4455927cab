' Looks up survey points in the SQLite database ArchPunti.db, whose path is built from ThpResDir
' on each call; each table holds point rows keyed by a nome column. RicavaCoordPunto and
' RicavaLatLongPunto read one whole table and scan it row by row for the first exact name match,
' returning its values through ByRef arguments. RicercaPFsuZona asks CreaListaTabelle for every
' table name, then scans all tables for PF points within a planar radius of a centre. Errors are
' reported in a message box and the method returns False.
Imports System.Data.SQLite
Imports System.Windows.Forms
Imports ConfigLib

Public Class GestArch
    Private _ThpResDir As String
    Public Property ThpResDir() As String
        Get
            Return _ThpResDir
        End Get
        Set(value As String)
            _ThpResDir = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when a row's nome equals NomePto, filling cx, cy, cz and Descr from it. On
    ''' a missing file, an error or no match it returns False and leaves the ByRef outputs
    ''' unchanged. SiPF enables the table-name rewrite below.
    ''' </summary>
    Public Function RicavaCoordPunto(ByVal NomePto As String, ByVal NomeTabella As String,
                                     ByRef cx As Double, ByRef cy As Double, ByRef cz As Double, ByRef Descr As String, ByVal SiPF As Boolean) As Boolean
        Dim ConnStr As String
        Dim SqlQuery As String
        Dim MyConn As SQLiteConnection
        Dim cmd As SQLiteCommand
        Dim MyReader As SQLiteDataReader
        Dim NomeDB As String
        NomeDB = ThpResDir & "\ArchPunti.db"
        If IO.File.Exists(NomeDB) = False Then
            MessageBox.Show("Non trovo l'archivio dei punti, potrebbe essere necessario" &
                            " ripetere l'installazione", "Attenzione",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ' With PregeoTipo set to RTAA and SiPF on, up to three leading zeros are dropped and RTAA
        ' is prefixed. For example, 0042 becomes 042, then 42, giving RTAA42, while 00005 loses
        ' only three zeros and gives RTAA05.
        If ConfigManager.GetSetting("PregeoTipo", "NAZ") = "RTAA" And SiPF Then
            If NomeTabella.StartsWith("0") Then
                NomeTabella = NomeTabella.Substring(1)
                If NomeTabella.StartsWith("0") Then
                    NomeTabella = NomeTabella.Substring(1)
                    If NomeTabella.StartsWith("0") Then
                        NomeTabella = NomeTabella.Substring(1)
                    End If
                End If
            End If
            NomeTabella = "RTAA" & NomeTabella
        End If
        ConnStr = "Data Source=" & NomeDB & ";Version=3;"
        MyConn = New SQLiteConnection(ConnStr)
        MyConn.Open()
        ' Closing brackets in the name are doubled so the name stays one bracketed identifier,
        ' e.g. a]b becomes [a]]b]. The whole table is read and filtered in code, not by a WHERE
        ' clause.
        SqlQuery = "SELECT * FROM [" & Replace(NomeTabella, "]", "]]") & "]"
        Try
            cmd = New SQLiteCommand(SqlQuery, MyConn)
        Catch ex As Exception
            MessageBox.Show("Errore inaspettato sulla lettura dell'archivio" & vbCrLf & ex.Message &
                                vbCrLf & "Probabile che l'archivio del comune interessato non sia stato caricato", "Attenzione",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            MyConn.Close()
            MyConn.Dispose()
            Return False
        End Try
        Try
            MyReader = cmd.ExecuteReader
        Catch ex As Exception
            MessageBox.Show("Errore inaspettato sulla lettura dell'archivio" & vbCrLf & ex.Message, "Attenzione",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            MyConn.Close()
            MyConn.Dispose()
            Return False
        End Try
        Try
            Do While MyReader.Read
                ' The first matching row wins and later duplicates are never read. Val parses text
                ' with a period as decimal separator regardless of locale, giving 0 for text that
                ' does not start with a number.
                If MyReader.Item("nome") = NomePto Then
                    cx = Val(MyReader.Item("cx"))
                    cy = Val(MyReader.Item("cy"))
                    cz = Val(MyReader.Item("cz"))
                    Descr = MyReader.Item("descr").ToString
                    ' Resources are released here because a match returns before the shared
                    ' cleanup at the end.
                    MyReader.Close()
                    MyConn.Close()
                    cmd.Dispose()
                    MyConn.Dispose()
                    Return True
                End If
            Loop
        Catch ex As Exception
            MessageBox.Show("Errore inaspettato sulla lettura dell'archivio" & vbCrLf & ex.Message, "Attenzione",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            MyReader.Close()
            MyConn.Close()
        End Try
        MyReader.Close()
        MyConn.Close()
        cmd.Dispose()
        MyConn.Dispose()
        Return False
    End Function
    ''' <summary>
    ''' Same lookup as RicavaCoordPunto but on lat, longi, qt and descr, and without the RTAA
    ''' rewrite, so NomeTabella is used exactly as given. Lat and Lon are the stored values passed
    ''' through CalcGPS.DegToRad, and QtEll is qt read with Val.
    ''' </summary>
    Public Function RicavaLatLongPunto(ByVal NomePto As String, ByVal NomeTabella As String,
                                     ByRef Lat As Double, ByRef Lon As Double, ByRef QtEll As Double, ByRef Descr As String) As Boolean
        Dim ConnStr As String
        Dim SqlQuery As String
        Dim MyConn As SQLiteConnection
        Dim cmd As SQLiteCommand
        Dim MyReader As SQLiteDataReader
        Dim GpsCalc As CalcGPS
        Dim NomeDB As String
        GpsCalc = New CalcGPS
        NomeDB = ThpResDir & "\ArchPunti.db"
        If IO.File.Exists(NomeDB) = False Then
            MessageBox.Show("Non trovo l'archivio dei punti, potrebbe essere necessario" &
                            " ripetere l'installazione", "Attenzione",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ConnStr = "Data Source=" & NomeDB & ";Version=3;"
        MyConn = New SQLiteConnection(ConnStr)
        MyConn.Open()
        SqlQuery = "SELECT * FROM [" & Replace(NomeTabella, "]", "]]") & "]"
        Try
            cmd = New SQLiteCommand(SqlQuery, MyConn)
        Catch ex As Exception
            MessageBox.Show("Errore inaspettato sulla lettura dell'archivio" & vbCrLf & ex.Message &
                                vbCrLf & "Probabile che l'archivio del comune interessato non sia stato caricato", "Attenzione",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            MyConn.Close()
            MyConn.Dispose()
            Return False
        End Try
        Try
            MyReader = cmd.ExecuteReader
        Catch ex As Exception
            MessageBox.Show("Errore inaspettato sulla lettura dell'archivio" & vbCrLf & ex.Message, "Attenzione",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            MyConn.Close()
            MyConn.Dispose()
            Return False
        End Try
        Try
            Do While MyReader.Read
                If MyReader.Item("nome") = NomePto Then
                    Lat = GpsCalc.DegToRad(MyReader.Item("lat"))
                    Lon = GpsCalc.DegToRad(MyReader.Item("longi"))
                    QtEll = Val(MyReader.Item("qt"))
                    Descr = MyReader.Item("descr").ToString
                    MyReader.Close()
                    MyConn.Close()
                    cmd.Dispose()
                    MyConn.Dispose()
                    GpsCalc = Nothing
                    Return True
                End If
            Loop
        Catch ex As Exception
            MessageBox.Show("Errore inaspettato sulla lettura dell'archivio" & vbCrLf & ex.Message, "Attenzione",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            MyReader.Close()
            MyConn.Close()
        End Try
        MyReader.Close()
        MyConn.Close()
        cmd.Dispose()
        MyConn.Dispose()
        Return False
    End Function

    ''' <summary>
    ''' Collects every point, across all tables, whose name starts with PF in any case and whose
    ''' planar distance from the centre is at most Raggio. Hits fill the four ByRef arrays at
    ''' indexes 1 to the count, leaving index 0 unused. With no hits the arrays are not resized, and
    ''' True is still returned.
    ''' </summary>
    Public Function RicercaPFsuZona(ByVal LatCenter As Double, ByVal LonCenter As Double, ByVal Fuso As Short, ByVal Raggio As Single, ByRef NomiPF() As String,
                                    ByRef LatPF() As Double, ByRef LonPF() As Double, ByRef DescrPF() As String) As Boolean
        Dim ConnStr As String
        Dim SqlQuery As String
        Dim MyConn As SQLiteConnection
        Dim cmd As SQLiteCommand
        Dim MyReader As SQLiteDataReader
        Dim GpsCalc As CalcGPS
        Dim NomeDB As String
        GpsCalc = New CalcGPS
        Dim ListTabelle() As String
        Dim x As Short
        Dim Lat As Double
        Dim Lon As Double
        Dim EstX As Double
        Dim EstY As Double
        Dim EstXPF As Double
        Dim EstYPF As Double
        Dim NumPFTrov As Short
        NomeDB = ThpResDir & "\ArchPunti.db"
        If IO.File.Exists(NomeDB) = False Then
            MessageBox.Show("Non trovo l'archivio dei punti, potrebbe essere necessario" &
                            " ripetere l'installazione", "Attenzione",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Cursor.Current = Cursors.WaitCursor
        ConnStr = "Data Source=" & NomeDB & ";Version=3;"
        MyConn = New SQLiteConnection(ConnStr)
        ReDim ListTabelle(0)
        ' CreaListaTabelle opens and closes MyConn itself, so it must run before MyConn.Open
        ' below. It fills ListTabelle starting at index 1.
        If CreaListaTabelle(MyConn, ListTabelle) = False Then
            MyConn.Close()
            MyConn.Dispose()
            Cursor.Current = Cursors.Default
            Return False
        End If
        ' The centre and every point are converted with the same Fuso and third argument, so their
        ' planar coordinates can be compared directly.
        GpsCalc.GeograficheToUTM(LatCenter, LonCenter, EstX, EstY, 3, Fuso)
        NumPFTrov = 0
        Try
            MyConn.Open()
            ' Starts at 1 because index 0 is empty. With no tables the upper bound is 0, so the
            ' loop is skipped and the method returns True with no results.
            For x = 1 To ListTabelle.GetUpperBound(0)
                SqlQuery = "SELECT * FROM [" & Replace(ListTabelle(x), "]", "]]") & "]"
                cmd = New SQLiteCommand(SqlQuery, MyConn)
                MyReader = cmd.ExecuteReader
                Do While MyReader.Read
                    ' ToString turns a null nome into an empty string, so such rows are skipped
                    ' instead of throwing.
                    If MyReader.Item("nome").ToString.ToUpper.StartsWith("PF") Then
                        If Not IsDBNull(MyReader.Item("lat")) And Not IsDBNull(MyReader.Item("longi")) Then
                            Lat = GpsCalc.DegToRad(MyReader.Item("lat"))
                            Lon = GpsCalc.DegToRad(MyReader.Item("longi"))
                        Else
                            ' A point without lat/long must not take the previous point's position.
                            Lat = 0
                            Lon = 0
                        End If
                        GpsCalc.GeograficheToUTM(Lat, Lon, EstXPF, EstYPF, 3, Fuso)
                        ' Straight-line distance in the projected plane: centre (1000, 2000) and
                        ' point (1003, 2004) give sqrt(9 + 16) = 5, kept when Raggio is 5 or more.
                        If Math.Sqrt((EstX - EstXPF) ^ 2 + (EstY - EstYPF) ^ 2) <= Raggio Then
                            NumPFTrov += 1
                            ' All four arrays grow together, so the nth hit sits at index n in
                            ' each.
                            ReDim Preserve NomiPF(NumPFTrov)
                            ReDim Preserve LatPF(NumPFTrov)
                            ReDim Preserve LonPF(NumPFTrov)
                            ReDim Preserve DescrPF(NumPFTrov)
                            NomiPF(NumPFTrov) = MyReader.Item("nome").ToString
                            LatPF(NumPFTrov) = Lat
                            LonPF(NumPFTrov) = Lon
                            DescrPF(NumPFTrov) = MyReader.Item("descr").ToString
                        End If
                    End If
                Loop
                cmd.Dispose()
                MyReader.Close()
            Next
            MyConn.Close()
            MyConn.Dispose()
            GpsCalc = Nothing
            Cursor.Current = Cursors.Default
            Return True
        Catch ex As Exception
            MessageBox.Show("Errore inaspettato sulla lettura dell'archivio" & vbCrLf & ex.Message, "Attenzione",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            MyConn.Close()
            MyConn.Dispose()
            GpsCalc = Nothing
            Cursor.Current = Cursors.Default
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Puts table names at indexes 1 to the table count, e.g. three tables give a four-slot array
    ''' with index 0 empty. It opens and closes objconn itself, so the connection must be closed on
    ''' entry.
    ''' </summary>
    Private Function CreaListaTabelle(ByRef objconn As SQLiteConnection, ByRef ListTabelle() As String) As Boolean
        Dim dt As DataTable = Nothing
        Dim j As Integer
        Try
            objconn.Open()
            dt = objconn.GetSchema("Tables")
            objconn.Close()

            ReDim ListTabelle(dt.Rows.Count)
            For j = 0 To dt.Rows.Count - 1
                ' Column 2 of the Tables schema is the table name, following catalog and schema.
                ListTabelle(j + 1) = dt.Rows(j).Item(2).ToString
            Next
        Catch ex As Exception
            MessageBox.Show("Errore inaspettato nella ricerca degli archivi" & vbCrLf & ex.Message, "Attenzione",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
        dt.Dispose()
        Return True
    End Function

End Class
