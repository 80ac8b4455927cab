' Exports the surveyed point list PointListRil to a file in one of three formats chosen by the
' user: semicolon-separated CSV, a styled HTML report whose text is Italian or English depending
' on StriLingua, or KML placemarks. SalvaGrigliaPunti is the entry point: it rejects an empty
' list, asks for a path with a save dialog and dispatches on the chosen filter to one writer.
' Every writer reads the same shared list, computes HRMS as the root-sum-square of the latitude
' and longitude standard deviations and VRMS as the height standard deviation, and formats both
' through MyOutFormat. EscapeHTML and EscapeCSV make free-text fields fit the markup or the
' separated line. Errors from any writer are caught by the entry point and shown in a message box.
Imports System.Xml

Partial Public Class FrmTheIA
    Inherits Form

    ''' <summary>
    ''' Writes the Italian HTML report: a fixed stylesheet, a header line with export time and point
    ''' count, one table row per point, then a statistics block. Any failure is rethrown as a plain
    ''' Exception carrying only the original message, which SalvaGrigliaPunti shows to the user.
    ''' </summary>
    Private Sub SalvaInFormatoHTML(nomeFile As String)
        Try
            ' Append is False, so an existing file is replaced rather than extended. Encoding.UTF8
            ' writes a byte-order mark before the text, consistent with the charset declared in
            ' the meta tag below.
            Using writer As New System.IO.StreamWriter(nomeFile, False, System.Text.Encoding.UTF8)

                ' HTML Header
                writer.WriteLine("<!DOCTYPE html>")
                writer.WriteLine("<html lang='it'>")
                writer.WriteLine("<head>")
                writer.WriteLine("    <meta charset='UTF-8'>")
                writer.WriteLine("    <meta name='viewport' content='width=device-width, initial-scale=1.0'>")
                writer.WriteLine("    <title>Punti GPS - Export</title>")
                writer.WriteLine("    <style>")
                writer.WriteLine("        body { font-family: Calibri, Arial, sans-serif; margin: 20px; background-color: #f5f5f5; }")
                writer.WriteLine("        .container { background-color: white; padding: 20px; border-radius: 8px; box-shadow: 0 2px 4px rgba(0,0,0,0.1); }")
                writer.WriteLine("        h1 { color: #2c3e50; text-align: center; margin-bottom: 10px; }")
                writer.WriteLine("        .info { text-align: center; color: #7f8c8d; margin-bottom: 20px; font-size: 14px; }")
                writer.WriteLine("        table { border-collapse: collapse; width: 100%; margin-top: 10px; }")
                writer.WriteLine("        th { background-color: #3498db; color: white; padding: 12px 8px; text-align: center; font-weight: bold; }")
                ' Column widths are bound to position through nth-child, so they stay correct only
                ' while the eleven headers and the eleven cells of each row keep the same order;
                ' the td rules below for columns 2, 3, 9 and 11 depend on that order too.
                writer.WriteLine("        th:nth-child(1) { width: 120px; } /* Nome */")
                writer.WriteLine("        th:nth-child(2) { width: 100px; } /* Lat */")
                writer.WriteLine("        th:nth-child(3) { width: 100px; } /* Lon */")
                writer.WriteLine("        th:nth-child(4) { width: 80px; }  /* Quota */")
                writer.WriteLine("        th:nth-child(5) { width: 70px; }  /* HRMS */")
                writer.WriteLine("        th:nth-child(6) { width: 70px; }  /* VRMS */")
                writer.WriteLine("        th:nth-child(7) { width: 90px; }  /* Data */")
                writer.WriteLine("        th:nth-child(8) { width: 80px; }  /* Ora */")
                writer.WriteLine("        th:nth-child(9) { width: 150px; } /* Descrizione */")
                writer.WriteLine("        th:nth-child(10) { width: 80px; } /* Codice */")
                writer.WriteLine("        th:nth-child(11) { width: 120px; } /* Foto */")
                writer.WriteLine("        td { padding: 8px; border: 1px solid #bdc3c7; text-align: center; }")
                writer.WriteLine("        td:first-child { text-align: left; font-weight: bold; color: #2c3e50; } /* Nome */")
                writer.WriteLine("        td:nth-child(2), td:nth-child(3) { font-family: 'Courier New', monospace; font-size: 11px; } /* Coordinate */")
                writer.WriteLine("        td:nth-child(9) { text-align: left; } /* Descrizione */")
                writer.WriteLine("        td:nth-child(11) { text-align: left; font-size: 11px; } /* Nome file */")
                ' Even rows get a grey background for readability, and the hover rule highlights
                ' the row under the pointer.
                writer.WriteLine("        tr:nth-child(even) { background-color: #ecf0f1; }")
                writer.WriteLine("        tr:hover { background-color: #d5dbdb; }")
                writer.WriteLine("        .numeric { text-align: right; font-family: 'Courier New', monospace; }")
                writer.WriteLine("        .empty { color: #95a5a6; font-style: italic; }")
                writer.WriteLine("        .stats { margin-top: 20px; padding: 15px; background-color: #ecf0f1; border-radius: 5px; }")
                writer.WriteLine("        .stats h3 { margin-top: 0; color: #2c3e50; }")
                ' When printed, the grey page background and the card shadow are dropped.
                writer.WriteLine("        @media print { body { background-color: white; } .container { box-shadow: none; } }")
                writer.WriteLine("    </style>")
                writer.WriteLine("</head>")
                writer.WriteLine("<body>")
                writer.WriteLine("    <div class='container'>")

                ' Titolo e info
                writer.WriteLine("        <h1>Punti GPS</h1>")
                ' The total shown here is PointListRil.Count, the same number as the rows written
                ' below.
                writer.WriteLine($"        <div class='info'>Esportato il {DateTime.Now.ToString("dd/MM/yyyy")} alle ore {DateTime.Now.ToString("HH:mm:ss")} - Totale punti: {PointListRil.Count}</div>")

                ' Inizio tabella
                writer.WriteLine("        <table>")
                writer.WriteLine("            <thead>")
                writer.WriteLine("                <tr>")

                ' Intestazioni (adattate al modello)
                Dim headers As String() = {"Nome", "Latitudine", "Longitudine", "Quota (m)", "HRMS", "VRMS", "Data", "Ora", "Descrizione", "Codice", "Foto"}
                For Each header As String In headers
                    writer.WriteLine($"                    <th>{header}</th>")
                Next

                writer.WriteLine("                </tr>")
                writer.WriteLine("            </thead>")
                writer.WriteLine("            <tbody>")

                ' Dati
                For i As Integer = 0 To PointListRil.Count - 1
                    ' Each point becomes one row of eleven cells in header order. Free text passes
                    ' through EscapeHTML, so a name like A<B> lands as A&lt;B&gt; and cannot break
                    ' the table. Coordinates use F9 and height F3 with the invariant culture, so
                    ' decimals always use a dot whatever the system locale, e.g. latitude
                    ' 45.1234567 prints as 45.123456700 and height 123.4 as 123.400.
                    writer.WriteLine("                <tr>")

                    ' Nome
                    writer.WriteLine($"                    <td>{EscapeHTML(PointListRil(i).Nome)}</td>")

                    ' Latitudine con precisione 9 decimali
                    writer.WriteLine($"                    <td class='numeric'>{PointListRil(i).Posizione.Latitude.ToString("F9", Globalization.CultureInfo.InvariantCulture)}</td>")

                    ' Longitudine con precisione 9 decimali
                    writer.WriteLine($"                    <td class='numeric'>{PointListRil(i).Posizione.Longitude.ToString("F9", Globalization.CultureInfo.InvariantCulture)}</td>")

                    ' Quota
                    writer.WriteLine($"                    <td class='numeric'>{PointListRil(i).Posizione.Height.ToString("F3", Globalization.CultureInfo.InvariantCulture)}</td>")

                    ' HRMS
                    Dim sHrms As String = MyOutFormat(Math.Sqrt(Math.Pow(PointListRil(i).Posizione.LatitudeStdDev, 2) + Math.Pow(PointListRil(i).Posizione.LongitudeStdDev, 2)), "0.0000", 0)
                    ' sHrms is the combined horizontal error sqrt(LatitudeStdDev² +
                    ' LongitudeStdDev²): with 0.003 and 0.004 it is sqrt(0.000009 + 0.000016) =
                    ' 0.005, which is then handed to MyOutFormat with pattern 0.0000.
                    writer.WriteLine($"                    <td class='numeric'>{sHrms}</td>")

                    ' VRMS
                    Dim sVrms As String = MyOutFormat(PointListRil(i).Posizione.HeightStdDev, "0.0000", 0)
                    ' VRMS is the height standard deviation alone, formatted the same way as HRMS.
                    ' The date and time cells that follow are both taken from the same
                    ' ComputationTime.
                    writer.WriteLine($"                    <td class='numeric'>{sVrms}</td>")

                    ' Data
                    writer.WriteLine($"                    <td>{PointListRil(i).Posizione.ComputationTime.ToString("dd/MM/yyyy")}</td>")

                    ' Ora
                    writer.WriteLine($"                    <td>{PointListRil(i).Posizione.ComputationTime.ToString("HH:mm:ss")}</td>")

                    ' Descrizione (gestisce stringhe vuote)
                    Dim descrizione As String = If(String.IsNullOrWhiteSpace(PointListRil(i).Descrizione), "<span class='empty'>-</span>", EscapeHTML(PointListRil(i).Descrizione))
                    ' A null, empty or whitespace description becomes a grey dash placeholder;
                    ' that span is markup and is written without escaping, while real text is
                    ' escaped.
                    writer.WriteLine($"                    <td>{descrizione}</td>")

                    ' Codice (gestisce stringhe vuote)
                    Dim codice As String = If(String.IsNullOrWhiteSpace(PointListRil(i).Codice), "<span class='empty'>-</span>", EscapeHTML(PointListRil(i).Codice))
                    ' Codice follows the same rule as the description: a placeholder span when
                    ' blank, escaped text otherwise.
                    writer.WriteLine($"                    <td>{codice}</td>")

                    ' Foto (gestisce stringhe vuote, mostra solo il nome file)
                    Dim foto As String
                    ' Only the file-name part of FileImg is shown, e.g. C:\Foto\P12.jpg becomes
                    ' P12.jpg; a blank path yields the Nessuna foto placeholder instead.
                    If String.IsNullOrWhiteSpace(PointListRil(i).FileImg) Then
                        foto = "<span class='empty'>Nessuna foto</span>"
                    Else
                        foto = EscapeHTML(IO.Path.GetFileName(PointListRil(i).FileImg))
                    End If
                    writer.WriteLine($"                    <td>{foto}</td>")

                    writer.WriteLine("                </tr>")
                Next

                writer.WriteLine("            </tbody>")
                writer.WriteLine("        </table>")

                ' Statistiche aggiuntive
                writer.WriteLine("        <div class='stats'>")
                writer.WriteLine("            <h3>Statistiche</h3>")
                ' The total is printed even for an empty list; the ranges below need at least one
                ' point.
                writer.WriteLine($"            <p><strong>Numero totale punti:</strong> {PointListRil.Count}</p>")

                ' Without this guard the min and max sentinels would be printed as they are, and
                ' the photo percentage would compute 0 / 0 and print NaN.
                If PointListRil.Count > 0 Then
                    ' Calcola range coordinate
                    Dim latMin As Double = Double.MaxValue, latMax As Double = Double.MinValue
                    ' Each minimum starts at the largest value of its type and each maximum at the
                    ' smallest, so the first point replaces both. Double.MinValue is the most
                    ' negative double, so negative latitudes, longitudes and heights are still
                    ' caught.
                    Dim lonMin As Double = Double.MaxValue, lonMax As Double = Double.MinValue
                    Dim heightMin As Double = Double.MaxValue, heightMax As Double = Double.MinValue
                    Dim puntiConFoto As Integer = 0
                    Dim dataMin As DateTime = DateTime.MaxValue, dataMax As DateTime = DateTime.MinValue

                    ' A single pass gathers all ranges and the photo count together; with only one
                    ' point each minimum equals its maximum.
                    For Each punto In PointListRil
                        ' Range coordinate
                        If punto.Posizione.Latitude < latMin Then latMin = punto.Posizione.Latitude
                        If punto.Posizione.Latitude > latMax Then latMax = punto.Posizione.Latitude
                        If punto.Posizione.Longitude < lonMin Then lonMin = punto.Posizione.Longitude
                        If punto.Posizione.Longitude > lonMax Then lonMax = punto.Posizione.Longitude

                        ' Range altitudine
                        If punto.Posizione.Height < heightMin Then heightMin = punto.Posizione.Height
                        If punto.Posizione.Height > heightMax Then heightMax = punto.Posizione.Height

                        ' Count punti con foto
                        If Not String.IsNullOrWhiteSpace(punto.FileImg) Then
                            puntiConFoto += 1
                        End If

                        ' Range date
                        If punto.Posizione.ComputationTime < dataMin Then dataMin = punto.Posizione.ComputationTime
                        If punto.Posizione.ComputationTime > dataMax Then dataMax = punto.Posizione.ComputationTime
                    Next

                    ' Coordinates are printed with six decimals and heights with two, e.g.
                    ' 45.1234567 prints as 45.123457. Unlike the table cells, these interpolations
                    ' use the current culture's number format.
                    writer.WriteLine($"            <p><strong>Range Latitudine:</strong> {latMin:F6}° ÷ {latMax:F6}°</p>")
                    writer.WriteLine($"            <p><strong>Range Longitudine:</strong> {lonMin:F6}° ÷ {lonMax:F6}°</p>")
                    writer.WriteLine($"            <p><strong>Range Quote:</strong> {heightMin:F2} m ÷ {heightMax:F2} m</p>")
                    ' Multiplying by 100.0 keeps the division in Double: 3 photos out of 8 points
                    ' gives 300.0 / 8 = 37.5, printed as 37.5%.
                    writer.WriteLine($"            <p><strong>Punti con foto:</strong> {puntiConFoto} ({puntiConFoto * 100.0 / PointListRil.Count:F1}%)</p>")
                    ' The survey period runs from the earliest to the latest ComputationTime found
                    ' in the loop, whatever the order of the list.
                    writer.WriteLine($"            <p><strong>Periodo rilievi:</strong> {dataMin:dd/MM/yyyy HH:mm} ÷ {dataMax:dd/MM/yyyy HH:mm}</p>")
                End If

                writer.WriteLine("        </div>")
                writer.WriteLine("    </div>")
                writer.WriteLine("</body>")
                writer.WriteLine("</html>")
            End Using

        Catch ex As Exception
            ' Only ex.Message is kept in the new exception; the original exception and its stack
            ' trace are not attached.
            Throw New Exception("Errore durante il salvataggio HTML: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the English version of the same report, with the same stylesheet, columns and
    ''' statistics. The differences are the English labels, month-first dates formatted with the
    ''' invariant culture, and No photo as the empty photo placeholder. Any change to one report's
    ''' layout or columns must be copied to the other to keep them alike.
    ''' </summary>
    Private Sub SaveToHTMLFormat(ByVal fileName As String)
        Try
            Using writer As New System.IO.StreamWriter(fileName, False, System.Text.Encoding.UTF8)

                ' HTML Header
                writer.WriteLine("<!DOCTYPE html>")
                writer.WriteLine("<html lang='en'>")
                writer.WriteLine("<head>")
                writer.WriteLine("    <meta charset='UTF-8'>")
                writer.WriteLine("    <meta name='viewport' content='width=device-width, initial-scale=1.0'>")
                writer.WriteLine("    <title>GPS Points - Export</title>")
                writer.WriteLine("    <style>")
                writer.WriteLine("        body { font-family: Calibri, Arial, sans-serif; margin: 20px; background-color: #f5f5f5; }")
                writer.WriteLine("        .container { background-color: white; padding: 20px; border-radius: 8px; box-shadow: 0 2px 4px rgba(0,0,0,0.1); }")
                writer.WriteLine("        h1 { color: #2c3e50; text-align: center; margin-bottom: 10px; }")
                writer.WriteLine("        .info { text-align: center; color: #7f8c8d; margin-bottom: 20px; font-size: 14px; }")
                writer.WriteLine("        table { border-collapse: collapse; width: 100%; margin-top: 10px; }")
                writer.WriteLine("        th { background-color: #3498db; color: white; padding: 12px 8px; text-align: center; font-weight: bold; }")
                writer.WriteLine("        th:nth-child(1) { width: 120px; } /* Name */")
                writer.WriteLine("        th:nth-child(2) { width: 100px; } /* Lat */")
                writer.WriteLine("        th:nth-child(3) { width: 100px; } /* Lon */")
                writer.WriteLine("        th:nth-child(4) { width: 80px; }  /* Height */")
                writer.WriteLine("        th:nth-child(5) { width: 70px; }  /* HRMS */")
                writer.WriteLine("        th:nth-child(6) { width: 70px; }  /* VRMS */")
                writer.WriteLine("        th:nth-child(7) { width: 90px; }  /* Date */")
                writer.WriteLine("        th:nth-child(8) { width: 80px; }  /* Time */")
                writer.WriteLine("        th:nth-child(9) { width: 150px; } /* Description */")
                writer.WriteLine("        th:nth-child(10) { width: 80px; } /* Code */")
                writer.WriteLine("        th:nth-child(11) { width: 120px; } /* Photo */")
                writer.WriteLine("        td { padding: 8px; border: 1px solid #bdc3c7; text-align: center; }")
                writer.WriteLine("        td:first-child { text-align: left; font-weight: bold; color: #2c3e50; } /* Name */")
                writer.WriteLine("        td:nth-child(2), td:nth-child(3) { font-family: 'Courier New', monospace; font-size: 11px; } /* Coordinates */")
                writer.WriteLine("        td:nth-child(9) { text-align: left; } /* Description */")
                writer.WriteLine("        td:nth-child(11) { text-align: left; font-size: 11px; } /* File name */")
                writer.WriteLine("        tr:nth-child(even) { background-color: #ecf0f1; }")
                writer.WriteLine("        tr:hover { background-color: #d5dbdb; }")
                writer.WriteLine("        .numeric { text-align: right; font-family: 'Courier New', monospace; }")
                writer.WriteLine("        .empty { color: #95a5a6; font-style: italic; }")
                writer.WriteLine("        .stats { margin-top: 20px; padding: 15px; background-color: #ecf0f1; border-radius: 5px; }")
                writer.WriteLine("        .stats h3 { margin-top: 0; color: #2c3e50; }")
                writer.WriteLine("        @media print { body { background-color: white; } .container { box-shadow: none; } }")
                writer.WriteLine("    </style>")
                writer.WriteLine("</head>")
                writer.WriteLine("<body>")
                writer.WriteLine("    <div class='container'>")

                ' Title and info
                writer.WriteLine("        <h1>GPS Points</h1>")
                ' The export date here is month-first and uses the invariant culture, matching the
                ' dates in the table rows.
                writer.WriteLine($"        <div class='info'>Exported on {DateTime.Now.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)} at {DateTime.Now.ToString("HH:mm:ss")} - Total points: {PointListRil.Count}</div>")

                ' Start table
                writer.WriteLine("        <table>")
                writer.WriteLine("            <thead>")
                writer.WriteLine("                <tr>")

                ' Headers (adapted to the model)
                Dim headers As String() = {"Name", "Latitude", "Longitude", "Height (m)", "HRMS", "VRMS", "Date", "Time", "Description", "Code", "Photo"}
                For Each header As String In headers
                    writer.WriteLine($"                    <th>{header}</th>")
                Next

                writer.WriteLine("                </tr>")
                writer.WriteLine("            </thead>")
                writer.WriteLine("            <tbody>")

                ' Data
                For i As Integer = 0 To PointListRil.Count - 1
                    ' The row cells mirror SalvaInFormatoHTML one for one, except the Date cell,
                    ' which is month-first through the invariant culture.
                    writer.WriteLine("                <tr>")

                    ' Name
                    writer.WriteLine($"                    <td>{EscapeHTML(PointListRil(i).Nome)}</td>")

                    ' Latitude with 9 decimal precision
                    writer.WriteLine($"                    <td class='numeric'>{PointListRil(i).Posizione.Latitude.ToString("F9", Globalization.CultureInfo.InvariantCulture)}</td>")

                    ' Longitude with 9 decimal precision
                    writer.WriteLine($"                    <td class='numeric'>{PointListRil(i).Posizione.Longitude.ToString("F9", Globalization.CultureInfo.InvariantCulture)}</td>")

                    ' Height
                    writer.WriteLine($"                    <td class='numeric'>{PointListRil(i).Posizione.Height.ToString("F3", Globalization.CultureInfo.InvariantCulture)}</td>")

                    ' HRMS
                    Dim sHrms As String = MyOutFormat(Math.Sqrt(Math.Pow(PointListRil(i).Posizione.LatitudeStdDev, 2) + Math.Pow(PointListRil(i).Posizione.LongitudeStdDev, 2)), "0.0000", 0)
                    writer.WriteLine($"                    <td class='numeric'>{sHrms}</td>")

                    ' VRMS
                    Dim sVrms As String = MyOutFormat(PointListRil(i).Posizione.HeightStdDev, "0.0000", 0)
                    writer.WriteLine($"                    <td class='numeric'>{sVrms}</td>")

                    ' Date
                    writer.WriteLine($"                    <td>{PointListRil(i).Posizione.ComputationTime.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)}</td>")

                    ' Time
                    writer.WriteLine($"                    <td>{PointListRil(i).Posizione.ComputationTime.ToString("HH:mm:ss")}</td>")

                    ' Description (handles empty strings)
                    Dim descrizione As String = If(String.IsNullOrWhiteSpace(PointListRil(i).Descrizione), "<span class='empty'>-</span>", EscapeHTML(PointListRil(i).Descrizione))
                    writer.WriteLine($"                    <td>{descrizione}</td>")

                    ' Code (handles empty strings)
                    Dim codice As String = If(String.IsNullOrWhiteSpace(PointListRil(i).Codice), "<span class='empty'>-</span>", EscapeHTML(PointListRil(i).Codice))
                    writer.WriteLine($"                    <td>{codice}</td>")

                    ' Photo (handles empty strings, shows only file name)
                    Dim foto As String
                    If String.IsNullOrWhiteSpace(PointListRil(i).FileImg) Then
                        foto = "<span class='empty'>No photo</span>"
                    Else
                        foto = EscapeHTML(IO.Path.GetFileName(PointListRil(i).FileImg))
                    End If
                    writer.WriteLine($"                    <td>{foto}</td>")

                    writer.WriteLine("                </tr>")
                Next

                writer.WriteLine("            </tbody>")
                writer.WriteLine("        </table>")

                ' Additional statistics
                writer.WriteLine("        <div class='stats'>")
                writer.WriteLine("            <h3>Statistics</h3>")
                writer.WriteLine($"            <p><strong>Total number of points:</strong> {PointListRil.Count}</p>")

                ' This is the same guard as in the Italian report: it keeps the sentinels out of
                ' the output and avoids a 0 / 0 photo percentage.
                If PointListRil.Count > 0 Then
                    ' Calculate coordinate ranges
                    Dim latMin As Double = Double.MaxValue, latMax As Double = Double.MinValue
                    Dim lonMin As Double = Double.MaxValue, lonMax As Double = Double.MinValue
                    Dim heightMin As Double = Double.MaxValue, heightMax As Double = Double.MinValue
                    Dim puntiConFoto As Integer = 0
                    Dim dataMin As DateTime = DateTime.MaxValue, dataMax As DateTime = DateTime.MinValue

                    For Each punto In PointListRil
                        ' Coordinate ranges
                        If punto.Posizione.Latitude < latMin Then latMin = punto.Posizione.Latitude
                        If punto.Posizione.Latitude > latMax Then latMax = punto.Posizione.Latitude
                        If punto.Posizione.Longitude < lonMin Then lonMin = punto.Posizione.Longitude
                        If punto.Posizione.Longitude > lonMax Then lonMax = punto.Posizione.Longitude

                        ' Height range
                        If punto.Posizione.Height < heightMin Then heightMin = punto.Posizione.Height
                        If punto.Posizione.Height > heightMax Then heightMax = punto.Posizione.Height

                        ' Points with photos count
                        If Not String.IsNullOrWhiteSpace(punto.FileImg) Then
                            puntiConFoto += 1
                        End If

                        ' Date range
                        If punto.Posizione.ComputationTime < dataMin Then dataMin = punto.Posizione.ComputationTime
                        If punto.Posizione.ComputationTime > dataMax Then dataMax = punto.Posizione.ComputationTime
                    Next

                    writer.WriteLine($"            <p><strong>Latitude range:</strong> {latMin:F6}° to {latMax:F6}°</p>")
                    writer.WriteLine($"            <p><strong>Longitude range:</strong> {lonMin:F6}° to {lonMax:F6}°</p>")
                    writer.WriteLine($"            <p><strong>Height range:</strong> {heightMin:F2} m to {heightMax:F2} m</p>")
                    writer.WriteLine($"            <p><strong>Points with photos:</strong> {puntiConFoto} ({puntiConFoto * 100.0 / PointListRil.Count:F1}%)</p>")
                    ' Both ends of the survey period are formatted month-first with the invariant
                    ' culture, like the table dates.
                    writer.WriteLine($"            <p><strong>Survey period:</strong> {dataMin.ToString("MM/dd/yyyy HH:mm", Globalization.CultureInfo.InvariantCulture)} to {dataMax.ToString("MM/dd/yyyy HH:mm", Globalization.CultureInfo.InvariantCulture)}</p>")
                End If

                writer.WriteLine("        </div>")
                writer.WriteLine("    </div>")
                writer.WriteLine("</body>")
                writer.WriteLine("</html>")
            End Using

        Catch ex As Exception
            ' The failure is wrapped as in the Italian writer, keeping only the message for the
            ' dialog shown by SalvaGrigliaPunti.
            Throw New Exception("Error during HTML export: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' escape HTML
    ''' </summary>
    ''' <param name="text">stringa da adattare</param>
    ''' <returns>restituisce la stringa adattata</returns>
    Private Function EscapeHTML(text As String) As String
        ' Null and empty both give an empty string, so callers can pass optional fields without
        ' checking them first.
        If String.IsNullOrEmpty(text) Then Return ""
        ' "&" is replaced first. Done later, it would also hit the "&" of the entities made by the
        ' other replacements, turning "<" into "&amp;lt;".
        Return text.Replace("&", "&amp;") _
               .Replace("<", "&lt;") _
               .Replace(">", "&gt;") _
               .Replace("""", "&quot;") _
               .Replace("'", "&#39;")
    End Function

    ''' <summary>
    ''' Builds the KML document in memory with XmlDocument and saves it in one step at the end, so a
    ''' failure before Save writes nothing. The structure is kml, then Document holding a name, a
    ''' description and a shared Style, then a single Folder with one Placemark per point.
    ''' Exceptions are not caught here; SalvaGrigliaPunti reports them.
    ''' </summary>
    Private Sub SalvaInFormatoKML(nomeFile As String)
        Dim doc As New XmlDocument()

        ' Dichiarazione XML
        Dim declaration As XmlDeclaration = doc.CreateXmlDeclaration("1.0", "UTF-8", Nothing)
        ' The declaration is appended before the root element so that it heads the saved file.
        doc.AppendChild(declaration)

        ' Elemento root KML
        Dim kmlElement As XmlElement = doc.CreateElement("kml")
        kmlElement.SetAttribute("xmlns", "http://www.opengis.net/kml/2.2")
        doc.AppendChild(kmlElement)

        ' Documento KML
        Dim documentElement As XmlElement = doc.CreateElement("Document")
        kmlElement.AppendChild(documentElement)

        ' Nome documento
        Dim nameElement As XmlElement = doc.CreateElement("name")
        nameElement.InnerText = "Punti GPS"
        documentElement.AppendChild(nameElement)

        ' Descrizione
        Dim descElement As XmlElement = doc.CreateElement("description")
        ' The description records the moment of export in day-first order.
        descElement.InnerText = "Lista punti GPS salvata il " & DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss")
        documentElement.AppendChild(descElement)

        ' Stile punti
        Dim styleElement As XmlElement = doc.CreateElement("Style")
        ' The id gpsPoint is what each placemark's styleUrl value #gpsPoint refers to; renaming
        ' one requires renaming the other.
        styleElement.SetAttribute("id", "gpsPoint")
        documentElement.AppendChild(styleElement)

        Dim iconStyleElement As XmlElement = doc.CreateElement("IconStyle")
        styleElement.AppendChild(iconStyleElement)

        Dim iconElement As XmlElement = doc.CreateElement("Icon")
        iconStyleElement.AppendChild(iconElement)

        Dim hrefElement As XmlElement = doc.CreateElement("href")
        hrefElement.InnerText = "http://maps.google.com/mapfiles/kml/pushpin/ylw-pushpin.png"
        iconElement.AppendChild(hrefElement)

        ' Folder per tutti i punti
        Dim folderElement As XmlElement = doc.CreateElement("Folder")
        ' Every placemark created in the loop is a child of this single Folder.
        documentElement.AppendChild(folderElement)

        Dim folderNameElement As XmlElement = doc.CreateElement("name")
        folderNameElement.InnerText = "Punti Misurati"
        folderElement.AppendChild(folderNameElement)

        ' Aggiungi ogni punto
        For i As Integer = 0 To PointListRil.Count - 1
            Dim placemarkElement As XmlElement = doc.CreateElement("Placemark")
            folderElement.AppendChild(placemarkElement)

            ' Nome
            Dim placemarkNameElement As XmlElement = doc.CreateElement("name")
            placemarkNameElement.InnerText = PointListRil(i).Nome
            placemarkElement.AppendChild(placemarkNameElement)

            ' Descrizione con coordinate
            Dim placemarkDescElement As XmlElement = doc.CreateElement("description")
            ' The balloon text is HTML with b and br tags. Numbers are converted with the current
            ' culture's ToString and then have commas replaced by dots, so 45,5 from a
            ' comma-decimal locale becomes 45.5. An empty Descrizione or Codice shows a dash, and
            ' the date and time use the current culture's short-date and long-time patterns.
            Dim descText As String =
                $"<b>Punto:</b> {PointListRil(i).Nome}<br/>" &
                $"<b>Coordinate:</b><br/>" &
                $"Lat: {PointListRil(i).Posizione.Latitude.ToString().Replace(",", ".")}°<br/>" &
                $"Lon: {PointListRil(i).Posizione.Longitude.ToString().Replace(",", ".")}°<br/>" &
                $"Quota: {PointListRil(i).Posizione.Height.ToString().Replace(",", ".")} m<br/>" &
                $"<b>Precisione:</b><br/>" &
                $"HRMS: {MyOutFormat(Math.Sqrt(Math.Pow(PointListRil(i).Posizione.LatitudeStdDev, 2) + Math.Pow(PointListRil(i).Posizione.LongitudeStdDev, 2)), "0.0000", 0)} m<br/>" &
                $"VRMS: {MyOutFormat(PointListRil(i).Posizione.HeightStdDev, "0.0000", 0)} m<br/>" &
                $"<b>Rilevamento:</b><br/>" &
                $"Data: {PointListRil(i).Posizione.ComputationTime.ToShortDateString()}<br/>" &
                $"Ora: {PointListRil(i).Posizione.ComputationTime.ToLongTimeString()}<br/>" &
                $"<b>Descrizione:</b> {If(String.IsNullOrEmpty(PointListRil(i).Descrizione), "-", PointListRil(i).Descrizione)}<br/>" &
                $"<b>Codice:</b> {If(String.IsNullOrEmpty(PointListRil(i).Codice), "-", PointListRil(i).Codice)}"

            ' The text is placed in a CDATA section so the tags stay as raw markup instead of
            ' being escaped, as assigning InnerText would do.
            placemarkDescElement.AppendChild(doc.CreateCDataSection(descText))
            placemarkElement.AppendChild(placemarkDescElement)

            ' Stile
            Dim styleUrlElement As XmlElement = doc.CreateElement("styleUrl")
            styleUrlElement.InnerText = "#gpsPoint"
            placemarkElement.AppendChild(styleUrlElement)

            ' Punto geometrico
            Dim pointElement As XmlElement = doc.CreateElement("Point")
            placemarkElement.AppendChild(pointElement)

            ' Coordinates reuse the comma-to-dot replacement, so a point at latitude 45.1,
            ' longitude 9.2 and height 120.5 yields 9.2,45.1,120.5, with commas used only as
            ' separators.
            Dim coordinatesElement As XmlElement = doc.CreateElement("coordinates")
            ' KML format: longitude,latitude,altitude
            coordinatesElement.InnerText = $"{PointListRil(i).Posizione.Longitude.ToString().Replace(",", ".")},{PointListRil(i).Posizione.Latitude.ToString().Replace(",", ".")},{PointListRil(i).Posizione.Height.ToString().Replace(",", ".")}"
            pointElement.AppendChild(coordinatesElement)
        Next

        ' Salva il documento
        doc.Save(nomeFile)
    End Sub

    ''' <summary>
    ''' Makes a field fit the semicolon-separated file. A value containing a semicolon, a double
    ''' quote, CR or LF is wrapped in double quotes with its inner quotes doubled, e.g. Pozzo
    ''' "A";nord becomes "Pozzo ""A"";nord". Commas are left alone because the separator is the
    ''' semicolon.
    ''' </summary>
    Private Function EscapeCSV(value As String) As String
        ' Null and empty both map to an empty field, which also covers optional columns such as a
        ' missing photo.
        If String.IsNullOrEmpty(value) Then Return ""

        ' Se contiene separatori, virgolette o capoversi, racchiudilo tra virgolette
        If value.Contains(";") Or value.Contains(Chr(34)) Or value.Contains(Chr(13) & Chr(10)) Or value.Contains(Chr(13)) Or value.Contains(Chr(10)) Then
            Return Chr(34) & value.Replace(Chr(34), Chr(34) & Chr(34)) & Chr(34)
        End If

        Return value
    End Function

    ''' <summary>
    ''' Esporta i punti rilevati su file CSV (;), HTML o KML scelto dall'utente
    ''' </summary>
    Private Sub SalvaGrigliaPunti()
        ' Every message text below is passed through Trad.Traduci together with StriLingua and
        ' TabMsg before being shown.
        Dim Trad = Language.Lingue.ModGlobalTranslate.TradGlob
        ' A missing or empty list stops here with an information box, so the writers are reached
        ' only with at least one point when called from this method.
        If PointListRil Is Nothing OrElse PointListRil.Count = 0 Then
            MessageBox.Show(Trad.Traduci("Nessun punto da esportare", StriLingua, "TabMsg"), Trad.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Using disposes the dialog. FilterIndex is 1-based, so 1 is CSV, 2 HTML and 3 KML,
        ' following the order of the Filter pairs; with the dialog's default settings, the name
        ' PuntiTheIA gets the extension of the selected filter.
        Using dialog As New SaveFileDialog()
            dialog.Filter = "CSV (*.csv)|*.csv|HTML (*.html)|*.html|KML (*.kml)|*.kml"
            dialog.FilterIndex = 1
            dialog.FileName = "PuntiTheIA"
            ' Cancelling or closing the dialog exits with nothing written.
            If dialog.ShowDialog() <> DialogResult.OK Then Exit Sub

            Try
                Select Case dialog.FilterIndex
                    Case 2
                        ' Only the exact value ITA selects the Italian report; any other language
                        ' gets the English one. KML and CSV have a single version each.
                        If StriLingua = "ITA" Then SalvaInFormatoHTML(dialog.FileName) Else SaveToHTMLFormat(dialog.FileName)
                    Case 3
                        SalvaInFormatoKML(dialog.FileName)
                    ' Case Else covers index 1, which is the CSV default.
                    Case Else
                        SalvaInFormatoCSV(dialog.FileName)
                End Select
            Catch ex As Exception
                ' Any exception from a writer, including the wrapped HTML ones, ends up here as an
                ' error box with its message; nothing is rethrown.
                MessageBox.Show(Trad.Traduci("Errore inaspettato : ", StriLingua, "TabMsg") & ex.Message, Trad.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Writes PointListRil as a semicolon-separated CSV with a header line, numbers with a dot.
    ''' </summary>
    Private Sub SalvaInFormatoCSV(nomeFile As String)
        ' Like the HTML writers, this replaces any existing file and writes UTF-8 with a
        ' byte-order mark.
        Using writer As New System.IO.StreamWriter(nomeFile, False, System.Text.Encoding.UTF8)
            ' The eleven names in this header must stay in step with the eleven values joined for
            ' each point below.
            writer.WriteLine("Nome;Descrizione;Codice;Latitudine;Longitudine;Quota;HRMS;VRMS;Data;Ora;Foto")
            For Each p As PuntoRilievo In PointListRil
                ' HRMS combines the two horizontal standard deviations as the HTML and KML exports
                ' do, e.g. 0.006 and 0.008 give sqrt(0.000036 + 0.000064) = 0.010.
                Dim hrms As Double = Math.Sqrt(Math.Pow(p.Posizione.LatitudeStdDev, 2) + Math.Pow(p.Posizione.LongitudeStdDev, 2))
                ' Text fields go through EscapeCSV. Numbers use MyOutFormat with fixed patterns:
                ' nine decimals for coordinates, three for height and four for the precisions.
                ' Date and time are formatted with the invariant culture as day-first and 24-hour.
                ' For the photo only the file name is kept; when FileImg is Nothing,
                ' Path.GetFileName returns Nothing and EscapeCSV turns it into an empty field.
                writer.WriteLine(String.Join(";", EscapeCSV(p.Nome), EscapeCSV(p.Descrizione), EscapeCSV(p.Codice),
                                             MyOutFormat(p.Posizione.Latitude, "0.000000000"), MyOutFormat(p.Posizione.Longitude, "0.000000000"),
                                             MyOutFormat(p.Posizione.Height, "0.000"), MyOutFormat(hrms, "0.0000"), MyOutFormat(p.Posizione.HeightStdDev, "0.0000"),
                                             p.Posizione.ComputationTime.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture),
                                             p.Posizione.ComputationTime.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture),
                                             EscapeCSV(IO.Path.GetFileName(p.FileImg))))
            Next
        End Using
    End Sub


End Class
