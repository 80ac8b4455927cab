' Stand-in for the Microsoft Jet 4.0 OLE DB provider, which Mono and Linux do not have. The three classes sit in
' the global namespace, so a caller's "Imports System.Data.OleDb" finds them first. Only "SELECT * FROM [Table]"
' is understood: the rows of an Access .mdb are read with mdbtools (mdb-export, Debian package mdbtools);
' an SQLite file holding the same table is read with System.Data.SQLite.
Imports System.Data.SQLite
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>Connection to the archive named by "Data Source=" in the connection string.</summary>
Public Class OleDbConnection
    Implements IDisposable
    Friend ReadOnly DataSource As String

    Public Sub New(connectionString As String)
        DataSource = Regex.Match(connectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim()
    End Sub

    Public Sub Open()
        If Not File.Exists(DataSource) Then Throw New FileNotFoundException("Archivio non trovato", DataSource)
    End Sub

    Public Sub Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

''' <summary>A "SELECT * FROM [Table]" on a connection.</summary>
Public Class OleDbCommand
    Implements IDisposable
    Private ReadOnly sql As String, conn As OleDbConnection

    Public Sub New(cmdText As String, connection As OleDbConnection)
        sql = cmdText
        conn = connection
    End Sub

    Public Function ExecuteReader() As OleDbDataReader
        Dim table = Regex.Match(sql, "FROM\s+\[?([^\]\s;]+)", RegexOptions.IgnoreCase).Groups(1).Value
        ' A copy under a plain name: the caller's path may be in another case or use "\".
        Dim tmp = Path.GetTempFileName()
        File.Copy(conn.DataSource, tmp, True)
        Try
            Dim head(15) As Byte
            Using fs = File.OpenRead(tmp)
                fs.Read(head, 0, 16)
            End Using
            If Encoding.ASCII.GetString(head).StartsWith("SQLite format 3") Then Return ReadSQLite(tmp, table)
            Return ReadMdb(tmp, table)
        Finally
            File.Delete(tmp)
        End Try
    End Function

    Private Shared Function ReadSQLite(file As String, table As String) As OleDbDataReader
        Dim res As New OleDbDataReader()
        Using cn As New SQLiteConnection("Data Source=" & file & ";Version=3;")
            cn.Open()
            Using cmd As New SQLiteCommand("SELECT * FROM [" & table.Replace("]", "]]") & "]", cn), rd = cmd.ExecuteReader()
                For i = 0 To rd.FieldCount - 1
                    res.Columns.Add(rd.GetName(i))
                Next
                While rd.Read()
                    Dim row(rd.FieldCount - 1) As Object
                    rd.GetValues(row)
                    res.Rows.Add(row)
                End While
            End Using
        End Using
        Return res
    End Function

    Private Shared Function ReadMdb(file As String, table As String) As OleDbDataReader
        Dim psi As New ProcessStartInfo("mdb-export", """" & file & """ """ & table & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True,
            .StandardOutputEncoding = Encoding.UTF8}
        Dim text As String, err As String
        Using p = Process.Start(psi)
            Dim errTask = p.StandardError.ReadToEndAsync()
            text = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            err = errTask.Result
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("mdb-export: " & err)
        End Using
        Dim records = ParseCsv(text)
        Dim res As New OleDbDataReader()
        If records.Count = 0 Then Return res
        res.Columns.AddRange(records(0))
        For Each r In records.Skip(1)
            res.Rows.Add(r.Cast(Of Object)().ToArray())
        Next
        Return res
    End Function

    ''' <summary>mdb-export's CSV: "," between fields, text in double quotes with "" for a quote, rows on lines.</summary>
    Private Shared Function ParseCsv(text As String) As List(Of String())
        Dim rows As New List(Of String()), fields As New List(Of String), cur As New StringBuilder()
        Dim quoted = False, i = 0
        While i < text.Length
            Dim c = text(i)
            If quoted Then
                If c = """"c AndAlso i + 1 < text.Length AndAlso text(i + 1) = """"c Then
                    cur.Append(c) : i += 1
                ElseIf c = """"c Then
                    quoted = False
                Else
                    cur.Append(c)
                End If
            ElseIf c = """"c Then
                quoted = True
            ElseIf c = ","c Then
                fields.Add(cur.ToString()) : cur.Clear()
            ElseIf c = vbLf Then
                fields.Add(cur.ToString().TrimEnd(ChrW(13))) : cur.Clear()
                rows.Add(fields.ToArray()) : fields.Clear()
            Else
                cur.Append(c)
            End If
            i += 1
        End While
        If cur.Length > 0 OrElse fields.Count > 0 Then fields.Add(cur.ToString()) : rows.Add(fields.ToArray())
        Return rows
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

''' <summary>The rows read by OleDbCommand, one at a time; a value by its column name.</summary>
Public Class OleDbDataReader
    Friend ReadOnly Columns As New List(Of String)
    Friend ReadOnly Rows As New List(Of Object())
    Private pos As Integer = -1

    Public Function Read() As Boolean
        pos += 1
        Return pos < Rows.Count
    End Function

    Default Public ReadOnly Property Item(name As String) As Object
        Get
            Dim i = Columns.FindIndex(Function(c) String.Equals(c, name, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Throw New IndexOutOfRangeException(name)
            Return If(i < Rows(pos).Length, Rows(pos)(i), DBNull.Value)
        End Get
    End Property

    Public Sub Close()
    End Sub
End Class
