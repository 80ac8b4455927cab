' Builds standalone HTML reports of grouped duplicate-point statistics, and opens a browser page
' of point snapshots. Four report writers take the same list of RisultatiGruppo. Their output
' differs only in the lang attribute, the visible labels and the order of the footer date. Each
' writer emits an inline stylesheet, then for each group a grid of means, variances and
' covariances and a table of per-point residuals, and writes the page in one call. The viewer
' routine runs a fixed sequence under ThpTempDir: make sure the image folder exists, group
' PointListRil by name, save the images, write the page, then launch it through the shell.
Imports System.IO
Imports System.Text
Imports System.Drawing.Imaging
Imports System.Web
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class FrmTheIA
    Inherits System.Windows.Forms.Form

    #Region "Dichiarazioni Variabili "

#End Region

#Region "Metodi"

#Region "Metodi Importa File"


    ''' <summary>
    ''' Renders the Italian report. The output depends only on risultati and the current clock. An
    ''' empty list still gives a valid page with just the heading and the timestamp, and a group
    ''' with no Scarti gets a table holding only its header row.
    ''' </summary>
    Private Sub CreaFileHTMLITA(risultati As List(Of RisultatiGruppo), htmlPath As String)
        ' The whole document is collected in one StringBuilder, so nothing touches the disk until
        ' the page is complete. An exception while building leaves any existing file at htmlPath
        ' unchanged.
        Dim sb As New StringBuilder()

        ' HTML Header
        sb.AppendLine("<!DOCTYPE html>")
        ' Declares the page language; the other three writers set en, es and fr here.
        sb.AppendLine("<html lang=""it"">")
        sb.AppendLine("<head>")
        ' Must agree with the encoding passed to File.WriteAllText at the end, otherwise the
        ' degree sign and accented labels would display as garbled characters.
        sb.AppendLine("    <meta charset=""UTF-8"">")
        sb.AppendLine("    <meta name=""viewport"" content=""width=device-width, initial-scale=1.0"">")
        sb.AppendLine("    <title>Analisi Punti Topografici Duplicati</title>")
        ' The stylesheet is inlined so the report is one self-contained file with no companion
        ' assets. The same block is repeated word for word in each writer, so a style change must
        ' be made in all four.
        sb.AppendLine("    <style>")
        sb.AppendLine("        body { font-family: Arial, sans-serif; margin: 20px; background-color: #f5f5f5; }")
        sb.AppendLine("        .container { max-width: 1200px; margin: 0 auto; background-color: white; padding: 20px; border-radius: 8px; box-shadow: 0 2px 10px rgba(0,0,0,0.1); }")
        sb.AppendLine("        h1 { color: #333; text-align: center; border-bottom: 2px solid #4CAF50; padding-bottom: 10px; }")
        sb.AppendLine("        h2 { color: #4CAF50; margin-top: 30px; }")
        sb.AppendLine("        .gruppo { margin: 20px 0; padding: 15px; border: 1px solid #ddd; border-radius: 5px; background-color: #fafafa; }")
        ' With auto-fit and minmax(200px, 1fr), a group at full width has 1168px of content
        ' (1200px minus 15px padding and 1px border on each side). Five columns fit (5×200 + 4×10
        ' = 1040) but six do not (1250), so the nine statistics wrap into rows of five and four.
        sb.AppendLine("        .statistiche { display: grid; grid-template-columns: repeat(auto-fit, minmax(200px, 1fr)); gap: 10px; margin: 15px 0; }")
        sb.AppendLine("        .stat-item { background-color: #e8f5e8; padding: 8px; border-radius: 4px; }")
        sb.AppendLine("        table { width: 100%; border-collapse: collapse; margin: 15px 0; }")
        sb.AppendLine("        th, td { border: 1px solid #ddd; padding: 8px; text-align: center; }")
        sb.AppendLine("        th { background-color: #4CAF50; color: white; }")
        ' Browsers wrap the rows in an implicit tbody, so the header row is child 1 and the first
        ' data row (child 2) is the first shaded one. The header keeps the green set by the th
        ' rule.
        sb.AppendLine("        tr:nth-child(even) { background-color: #f2f2f2; }")
        sb.AppendLine("        .numero { font-family: monospace; }")
        sb.AppendLine("        .timestamp { text-align: center; color: #666; margin-top: 20px; font-style: italic; }")
        sb.AppendLine("    </style>")
        sb.AppendLine("</head>")
        sb.AppendLine("<body>")
        sb.AppendLine("    <div class=""container"">")
        sb.AppendLine("        <h1>Analisi Punti Topografici Duplicati</h1>")

        ' Contenuto per ogni gruppo
        For Each gruppo In risultati
            ' Each group becomes one bordered block. The class names stay Italian in every
            ' language so the shared stylesheet applies unchanged.
            sb.AppendLine("        <div class=""gruppo"">")
            ' Nome is the only value passed through HttpUtility.HtmlEncode, so a name such as A<1
            ' & B shows literally instead of breaking the markup. NumeroPunti is printed as it is
            ' and is not checked against the number of Scarti rows below.
            sb.AppendLine($"            <h2>Gruppo: {HttpUtility.HtmlEncode(gruppo.Nome)} ({gruppo.NumeroPunti} punti)</h2>")

            ' Statistiche
            sb.AppendLine("            <div class=""statistiche"">")
            ' Interpolated values use the current culture, not the page language. Under an Italian
            ' culture, 45.123456789 with F8 prints as 45,12345679, even on the English report.
            sb.AppendLine($"                <div class=""stat-item""><strong>Media Latitudine:</strong><br><span class=""numero"">{gruppo.MediaLatitude:F8}°</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Media Longitudine:</strong><br><span class=""numero"">{gruppo.MediaLongitude:F8}°</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Media Quota:</strong><br><span class=""numero"">{gruppo.MediaHeight:F3} m</span></div>")
            ' The angular variances and covariances use E6 because they can be tiny. A value of
            ' 1.2E-11 would print as 0.000000 under F6, but as 1.200000E-011 under E6.
            sb.AppendLine($"                <div class=""stat-item""><strong>Varianza Lat:</strong><br><span class=""numero"">{gruppo.VarianzaLatitude:E6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Varianza Lon:</strong><br><span class=""numero"">{gruppo.VarianzaLongitude:E6}</span></div>")
            ' The height variance is printed with F6, unlike the angular ones, so any value below
            ' 0.0000005 shows as 0.000000.
            sb.AppendLine($"                <div class=""stat-item""><strong>Varianza Quota:</strong><br><span class=""numero"">{gruppo.VarianzaHeight:F6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Cov. Lat-Lon:</strong><br><span class=""numero"">{gruppo.CovarianzaLatLon:E6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Cov. Lat-Quota:</strong><br><span class=""numero"">{gruppo.CovarianzaLatHeight:E6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Cov. Lon-Quota:</strong><br><span class=""numero"">{gruppo.CovarianzaLonHeight:E6}</span></div>")
            sb.AppendLine("            </div>")

            ' Tabella degli scarti
            sb.AppendLine("            <h3>Scarti individuali</h3>")
            sb.AppendLine("            <table>")
            sb.AppendLine("                <tr>")
            ' The Indice Lista column shows IndiceOriginale. Rows follow the stored order of
            ' Scarti and are not sorted here.
            sb.AppendLine("                    <th>Indice Lista</th>")
            sb.AppendLine("                    <th>Scarto Latitudine</th>")
            sb.AppendLine("                    <th>Scarto Longitudine</th>")
            sb.AppendLine("                    <th>Scarto Quota</th>")
            sb.AppendLine("                    <th>Scarto 3D</th>")
            sb.AppendLine("                </tr>")

            ' One row per residual record; the five cells must stay in the same order as the
            ' header cells above.
            For Each scarto In gruppo.Scarti
                sb.AppendLine("                <tr>")
                sb.AppendLine($"                    <td>{scarto.IndiceOriginale}</td>")
                ' Latitude and longitude residuals use E6 like the angular variances, while the
                ' height and 3D residuals use F6, matching the split used in the statistics grid.
                sb.AppendLine($"                    <td class=""numero"">{scarto.ScartoLatitude:E6}</td>")
                sb.AppendLine($"                    <td class=""numero"">{scarto.ScartoLongitude:E6}</td>")
                sb.AppendLine($"                    <td class=""numero"">{scarto.ScartoHeight:F6}</td>")
                sb.AppendLine($"                    <td class=""numero"">{scarto.Scarto3D:F6}</td>")
                sb.AppendLine("                </tr>")
            Next

            sb.AppendLine("            </table>")
            sb.AppendLine("        </div>")
        Next

        ' Footer
        sb.AppendLine($"        <div class=""timestamp"">Generato il: {DateTime.Now:dd/MM/yyyy HH:mm:ss}</div>")
        ' The timestamp just written uses local time from DateTime.Now. The slashes in dd/MM/yyyy
        ' are replaced by the culture's date separator, so some cultures show dots or dashes
        ' instead.
        sb.AppendLine("    </div>")
        sb.AppendLine("</body>")
        ' After this the page is written in one call. File.WriteAllText creates or overwrites
        ' htmlPath, and Encoding.UTF8 puts a byte order mark ahead of the text. A missing folder
        ' or a locked file throws to the caller.
        sb.AppendLine("</html>")

        ' Scrivi il file
        File.WriteAllText(htmlPath, sb.ToString(), Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' English counterpart of CreaFileHTMLITA, with the same structure and number formats. Being
    ''' Shared, it depends only on its arguments.
    ''' </summary>
    Private Shared Sub CreaFileHTMLENG(risultati As List(Of RisultatiGruppo), htmlPath As String)
        Dim sb As New StringBuilder()

        ' HTML Header
        sb.AppendLine("<!DOCTYPE html>")
        ' Only this attribute and the visible strings differ from the Italian writer; the CSS
        ' class names keep their Italian spelling.
        sb.AppendLine("<html lang=""en"">")
        sb.AppendLine("<head>")
        sb.AppendLine("    <meta charset=""UTF-8"">")
        sb.AppendLine("    <meta name=""viewport"" content=""width=device-width, initial-scale=1.0"">")
        sb.AppendLine("    <title>Duplicate Topographic Points Analysis</title>")
        sb.AppendLine("    <style>")
        sb.AppendLine("        body { font-family: Arial, sans-serif; margin: 20px; background-color: #f5f5f5; }")
        sb.AppendLine("        .container { max-width: 1200px; margin: 0 auto; background-color: white; padding: 20px; border-radius: 8px; box-shadow: 0 2px 10px rgba(0,0,0,0.1); }")
        sb.AppendLine("        h1 { color: #333; text-align: center; border-bottom: 2px solid #4CAF50; padding-bottom: 10px; }")
        sb.AppendLine("        h2 { color: #4CAF50; margin-top: 30px; }")
        sb.AppendLine("        .gruppo { margin: 20px 0; padding: 15px; border: 1px solid #ddd; border-radius: 5px; background-color: #fafafa; }")
        sb.AppendLine("        .statistiche { display: grid; grid-template-columns: repeat(auto-fit, minmax(200px, 1fr)); gap: 10px; margin: 15px 0; }")
        sb.AppendLine("        .stat-item { background-color: #e8f5e8; padding: 8px; border-radius: 4px; }")
        sb.AppendLine("        table { width: 100%; border-collapse: collapse; margin: 15px 0; }")
        sb.AppendLine("        th, td { border: 1px solid #ddd; padding: 8px; text-align: center; }")
        sb.AppendLine("        th { background-color: #4CAF50; color: white; }")
        sb.AppendLine("        tr:nth-child(even) { background-color: #f2f2f2; }")
        sb.AppendLine("        .numero { font-family: monospace; }")
        sb.AppendLine("        .timestamp { text-align: center; color: #666; margin-top: 20px; font-style: italic; }")
        sb.AppendLine("    </style>")
        sb.AppendLine("</head>")
        sb.AppendLine("<body>")
        sb.AppendLine("    <div class=""container"">")
        sb.AppendLine("        <h1>Duplicate Topographic Points Analysis</h1>")

        ' Contenuto per ogni gruppo
        For Each gruppo In risultati
            sb.AppendLine("        <div class=""gruppo"">")
            ' The label follows NumeroPunti without choosing between singular and plural, so a
            ' group of 1 reads (1 points).
            sb.AppendLine($"            <h2>Group: {HttpUtility.HtmlEncode(gruppo.Nome)} ({gruppo.NumeroPunti} points)</h2>")

            ' Statistics
            sb.AppendLine("            <div class=""statistiche"">")
            sb.AppendLine($"                <div class=""stat-item""><strong>Mean Latitude:</strong><br><span class=""numero"">{gruppo.MediaLatitude:F8}°</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Mean Longitude:</strong><br><span class=""numero"">{gruppo.MediaLongitude:F8}°</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Mean Elevation:</strong><br><span class=""numero"">{gruppo.MediaHeight:F3} m</span></div>")
            ' Same E6/F6 split as in the other writers: angular variances in scientific notation,
            ' elevation variance in fixed notation.
            sb.AppendLine($"                <div class=""stat-item""><strong>Latitude Variance:</strong><br><span class=""numero"">{gruppo.VarianzaLatitude:E6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Longitude Variance:</strong><br><span class=""numero"">{gruppo.VarianzaLongitude:E6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Elevation Variance:</strong><br><span class=""numero"">{gruppo.VarianzaHeight:F6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Lat-Lon Covariance:</strong><br><span class=""numero"">{gruppo.CovarianzaLatLon:E6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Lat-Elevation Cov.:</strong><br><span class=""numero"">{gruppo.CovarianzaLatHeight:E6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Lon-Elevation Cov.:</strong><br><span class=""numero"">{gruppo.CovarianzaLonHeight:E6}</span></div>")
            sb.AppendLine("            </div>")

            ' Residuals table
            sb.AppendLine("            <h3>Individual Residuals</h3>")
            sb.AppendLine("            <table>")
            sb.AppendLine("                <tr>")
            sb.AppendLine("                    <th>List Index</th>")
            sb.AppendLine("                    <th>Latitude Residual</th>")
            sb.AppendLine("                    <th>Longitude Residual</th>")
            sb.AppendLine("                    <th>Elevation Residual</th>")
            sb.AppendLine("                    <th>3D Residual</th>")
            sb.AppendLine("                </tr>")

            For Each scarto In gruppo.Scarti
                sb.AppendLine("                <tr>")
                sb.AppendLine($"                    <td>{scarto.IndiceOriginale}</td>")
                sb.AppendLine($"                    <td class=""numero"">{scarto.ScartoLatitude:E6}</td>")
                sb.AppendLine($"                    <td class=""numero"">{scarto.ScartoLongitude:E6}</td>")
                sb.AppendLine($"                    <td class=""numero"">{scarto.ScartoHeight:F6}</td>")
                sb.AppendLine($"                    <td class=""numero"">{scarto.Scarto3D:F6}</td>")
                sb.AppendLine("                </tr>")
            Next

            sb.AppendLine("            </table>")
            sb.AppendLine("        </div>")
        Next

        ' Footer
        sb.AppendLine($"        <div class=""timestamp"">Generated on: {DateTime.Now:MM/dd/yyyy HH:mm:ss}</div>")
        ' The footer above puts the month first (MM/dd/yyyy), unlike the day-first Italian,
        ' Spanish and French pages. So 03/04 means 4 March here but 3 April on the other pages.
        sb.AppendLine("    </div>")
        sb.AppendLine("</body>")
        sb.AppendLine("</html>")

        ' Write the file
        File.WriteAllText(htmlPath, sb.ToString(), Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' Spanish counterpart. Its markup, styles and formats match the other writers line for line,
    ''' so any change to the columns or statistics must be repeated here.
    ''' </summary>
    Private Shared Sub CreaFileHTMLSPA(risultati As List(Of RisultatiGruppo), htmlPath As String)
        Dim sb As New StringBuilder()

        ' HTML Header in Spanish
        sb.AppendLine("<!DOCTYPE html>")
        sb.AppendLine("<html lang=""es"">")
        sb.AppendLine("<head>")
        sb.AppendLine("    <meta charset=""UTF-8"">")
        sb.AppendLine("    <meta name=""viewport"" content=""width=device-width, initial-scale=1.0"">")
        sb.AppendLine("    <title>Análisis de Puntos Topográficos Duplicados</title>")
        sb.AppendLine("    <style>")
        sb.AppendLine("        body { font-family: Arial, sans-serif; margin: 20px; background-color: #f5f5f5; }")
        sb.AppendLine("        .container { max-width: 1200px; margin: 0 auto; background-color: white; padding: 20px; border-radius: 8px; box-shadow: 0 2px 10px rgba(0,0,0,0.1); }")
        sb.AppendLine("        h1 { color: #333; text-align: center; border-bottom: 2px solid #4CAF50; padding-bottom: 10px; }")
        sb.AppendLine("        h2 { color: #4CAF50; margin-top: 30px; }")
        sb.AppendLine("        .gruppo { margin: 20px 0; padding: 15px; border: 1px solid #ddd; border-radius: 5px; background-color: #fafafa; }")
        sb.AppendLine("        .statistiche { display: grid; grid-template-columns: repeat(auto-fit, minmax(200px, 1fr)); gap: 10px; margin: 15px 0; }")
        sb.AppendLine("        .stat-item { background-color: #e8f5e8; padding: 8px; border-radius: 4px; }")
        sb.AppendLine("        table { width: 100%; border-collapse: collapse; margin: 15px 0; }")
        sb.AppendLine("        th, td { border: 1px solid #ddd; padding: 8px; text-align: center; }")
        sb.AppendLine("        th { background-color: #4CAF50; color: white; }")
        sb.AppendLine("        tr:nth-child(even) { background-color: #f2f2f2; }")
        sb.AppendLine("        .numero { font-family: monospace; }")
        sb.AppendLine("        .timestamp { text-align: center; color: #666; margin-top: 20px; font-style: italic; }")
        sb.AppendLine("    </style>")
        sb.AppendLine("</head>")
        sb.AppendLine("<body>")
        sb.AppendLine("    <div class=""container"">")
        sb.AppendLine("        <h1>Análisis de Puntos Topográficos Duplicados</h1>")

        ' Content for each group
        For Each gruppo In risultati
            sb.AppendLine("        <div class=""gruppo"">")
            ' Only the label words change. The encoded Nome and the plain NumeroPunti are handled
            ' as in the other languages.
            sb.AppendLine($"            <h2>Grupo: {HttpUtility.HtmlEncode(gruppo.Nome)} ({gruppo.NumeroPunti} puntos)</h2>")

            ' Statistics
            sb.AppendLine("            <div class=""statistiche"">")
            sb.AppendLine($"                <div class=""stat-item""><strong>Media Latitud:</strong><br><span class=""numero"">{gruppo.MediaLatitude:F8}°</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Media Longitud:</strong><br><span class=""numero"">{gruppo.MediaLongitude:F8}°</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Media Elevación:</strong><br><span class=""numero"">{gruppo.MediaHeight:F3} m</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Varianza Latitud:</strong><br><span class=""numero"">{gruppo.VarianzaLatitude:E6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Varianza Longitud:</strong><br><span class=""numero"">{gruppo.VarianzaLongitude:E6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Varianza Elevación:</strong><br><span class=""numero"">{gruppo.VarianzaHeight:F6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Cov. Lat-Lon:</strong><br><span class=""numero"">{gruppo.CovarianzaLatLon:E6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Cov. Lat-Elevación:</strong><br><span class=""numero"">{gruppo.CovarianzaLatHeight:E6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Cov. Lon-Elevación:</strong><br><span class=""numero"">{gruppo.CovarianzaLonHeight:E6}</span></div>")
            sb.AppendLine("            </div>")

            ' Residuals table
            sb.AppendLine("            <h3>Residuos Individuales</h3>")
            sb.AppendLine("            <table>")
            sb.AppendLine("                <tr>")
            sb.AppendLine("                    <th>Índice Lista</th>")
            sb.AppendLine("                    <th>Residuo Latitud</th>")
            sb.AppendLine("                    <th>Residuo Longitud</th>")
            sb.AppendLine("                    <th>Residuo Elevación</th>")
            sb.AppendLine("                    <th>Residuo 3D</th>")
            sb.AppendLine("                </tr>")

            For Each scarto In gruppo.Scarti
                sb.AppendLine("                <tr>")
                sb.AppendLine($"                    <td>{scarto.IndiceOriginale}</td>")
                sb.AppendLine($"                    <td class=""numero"">{scarto.ScartoLatitude:E6}</td>")
                sb.AppendLine($"                    <td class=""numero"">{scarto.ScartoLongitude:E6}</td>")
                sb.AppendLine($"                    <td class=""numero"">{scarto.ScartoHeight:F6}</td>")
                sb.AppendLine($"                    <td class=""numero"">{scarto.Scarto3D:F6}</td>")
                sb.AppendLine("                </tr>")
            Next

            sb.AppendLine("            </table>")
            sb.AppendLine("        </div>")
        Next

        ' Footer
        sb.AppendLine($"        <div class=""timestamp"">Generado el: {DateTime.Now:dd/MM/yyyy HH:mm:ss}</div>")
        sb.AppendLine("    </div>")
        sb.AppendLine("</body>")
        sb.AppendLine("</html>")

        ' Write the file
        File.WriteAllText(htmlPath, sb.ToString(), Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' French counterpart. It differs only in its text, including the space French typography puts
    ''' before each colon (Groupe :, Généré le :).
    ''' </summary>
    Private Shared Sub CreaFileHTMLFRA(risultati As List(Of RisultatiGruppo), htmlPath As String)
        Dim sb As New StringBuilder()

        ' HTML Header in French
        sb.AppendLine("<!DOCTYPE html>")
        sb.AppendLine("<html lang=""fr"">")
        sb.AppendLine("<head>")
        sb.AppendLine("    <meta charset=""UTF-8"">")
        sb.AppendLine("    <meta name=""viewport"" content=""width=device-width, initial-scale=1.0"">")
        sb.AppendLine("    <title>Analyse des Points Topographiques Dupliqués</title>")
        sb.AppendLine("    <style>")
        sb.AppendLine("        body { font-family: Arial, sans-serif; margin: 20px; background-color: #f5f5f5; }")
        sb.AppendLine("        .container { max-width: 1200px; margin: 0 auto; background-color: white; padding: 20px; border-radius: 8px; box-shadow: 0 2px 10px rgba(0,0,0,0.1); }")
        sb.AppendLine("        h1 { color: #333; text-align: center; border-bottom: 2px solid #4CAF50; padding-bottom: 10px; }")
        sb.AppendLine("        h2 { color: #4CAF50; margin-top: 30px; }")
        sb.AppendLine("        .gruppo { margin: 20px 0; padding: 15px; border: 1px solid #ddd; border-radius: 5px; background-color: #fafafa; }")
        sb.AppendLine("        .statistiche { display: grid; grid-template-columns: repeat(auto-fit, minmax(200px, 1fr)); gap: 10px; margin: 15px 0; }")
        sb.AppendLine("        .stat-item { background-color: #e8f5e8; padding: 8px; border-radius: 4px; }")
        sb.AppendLine("        table { width: 100%; border-collapse: collapse; margin: 15px 0; }")
        sb.AppendLine("        th, td { border: 1px solid #ddd; padding: 8px; text-align: center; }")
        sb.AppendLine("        th { background-color: #4CAF50; color: white; }")
        sb.AppendLine("        tr:nth-child(even) { background-color: #f2f2f2; }")
        sb.AppendLine("        .numero { font-family: monospace; }")
        sb.AppendLine("        .timestamp { text-align: center; color: #666; margin-top: 20px; font-style: italic; }")
        sb.AppendLine("    </style>")
        sb.AppendLine("</head>")
        sb.AppendLine("<body>")
        sb.AppendLine("    <div class=""container"">")
        sb.AppendLine("        <h1>Analyse des Points Topographiques Dupliqués</h1>")

        ' Content for each group
        For Each gruppo In risultati
            sb.AppendLine("        <div class=""gruppo"">")
            sb.AppendLine($"            <h2>Groupe : {HttpUtility.HtmlEncode(gruppo.Nome)} ({gruppo.NumeroPunti} points)</h2>")

            ' Statistics
            sb.AppendLine("            <div class=""statistiche"">")
            sb.AppendLine($"                <div class=""stat-item""><strong>Latitude Moyenne :</strong><br><span class=""numero"">{gruppo.MediaLatitude:F8}°</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Longitude Moyenne :</strong><br><span class=""numero"">{gruppo.MediaLongitude:F8}°</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Altitude Moyenne :</strong><br><span class=""numero"">{gruppo.MediaHeight:F3} m</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Variance Latitude :</strong><br><span class=""numero"">{gruppo.VarianzaLatitude:E6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Variance Longitude :</strong><br><span class=""numero"">{gruppo.VarianzaLongitude:E6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Variance Altitude :</strong><br><span class=""numero"">{gruppo.VarianzaHeight:F6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Cov. Lat-Lon :</strong><br><span class=""numero"">{gruppo.CovarianzaLatLon:E6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Cov. Lat-Altitude :</strong><br><span class=""numero"">{gruppo.CovarianzaLatHeight:E6}</span></div>")
            sb.AppendLine($"                <div class=""stat-item""><strong>Cov. Lon-Altitude :</strong><br><span class=""numero"">{gruppo.CovarianzaLonHeight:E6}</span></div>")
            sb.AppendLine("            </div>")

            ' Residuals table
            sb.AppendLine("            <h3>Résidus Individuels</h3>")
            sb.AppendLine("            <table>")
            sb.AppendLine("                <tr>")
            sb.AppendLine("                    <th>Indice Liste</th>")
            sb.AppendLine("                    <th>Résidu Latitude</th>")
            sb.AppendLine("                    <th>Résidu Longitude</th>")
            sb.AppendLine("                    <th>Résidu Altitude</th>")
            sb.AppendLine("                    <th>Résidu 3D</th>")
            sb.AppendLine("                </tr>")

            ' This residual loop is the same in all four writers. IndiceOriginale is written
            ' without a format specifier, so it appears exactly as its default string form.
            For Each scarto In gruppo.Scarti
                sb.AppendLine("                <tr>")
                sb.AppendLine($"                    <td>{scarto.IndiceOriginale}</td>")
                sb.AppendLine($"                    <td class=""numero"">{scarto.ScartoLatitude:E6}</td>")
                sb.AppendLine($"                    <td class=""numero"">{scarto.ScartoLongitude:E6}</td>")
                sb.AppendLine($"                    <td class=""numero"">{scarto.ScartoHeight:F6}</td>")
                sb.AppendLine($"                    <td class=""numero"">{scarto.Scarto3D:F6}</td>")
                sb.AppendLine("                </tr>")
            Next

            sb.AppendLine("            </table>")
            sb.AppendLine("        </div>")
        Next

        ' Footer
        sb.AppendLine($"        <div class=""timestamp"">Généré le : {DateTime.Now:dd/MM/yyyy HH:mm:ss}</div>")
        sb.AppendLine("    </div>")
        sb.AppendLine("</body>")
        sb.AppendLine("</html>")

        ' Write the file
        File.WriteAllText(htmlPath, sb.ToString(), Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' Shows the point snapshots in the default browser. Grouping must come first, because
    ''' SalvaImmagini and CreaFileHTML both take the grouped list, and the page is launched only
    ''' after it has been written. An exception in any step skips the remaining steps and is
    ''' reported in a message box; nothing is rethrown.
    ''' </summary>
    Private Sub CreaVisualizzatorePunti()
        Try
            ' 1. Creazione directory temporanea se non esiste base path + thpdir
            Dim imageDir As String = Path.Combine(ThpTempDir, "PointImages")
            ' Directory.CreateDirectory builds every missing level of the path, so it also creates
            ' ThpTempDir if that folder is missing.
            If Not Directory.Exists(imageDir) Then
                Directory.CreateDirectory(imageDir)
            End If

            ' 2. Raggruppamento punti e salvataggio immagini
            Dim puntiRaggruppati = RaggruppaPunti(PointListRil)

            ' Salva immagini su disco
            SalvaImmagini(puntiRaggruppati, imageDir)

            ' 3. Creazione file HTML
            Dim outputHtml = Path.Combine(ThpTempDir, "theiaptisnapshot.html")
            ' The page path is fixed, so each run overwrites the previous theiaptisnapshot.html,
            ' which sits next to the PointImages folder.
            CreaFileHTML(puntiRaggruppati, outputHtml)

            ' 4. Apri automaticamente nel browser
            Dim startInfo As New ProcessStartInfo(outputHtml)
            ' Needed so the .html path is opened by its associated application. With shell
            ' execution off, which is the default on .NET Core and later, Process.Start would try
            ' to run the file as a program and fail.
            startInfo.UseShellExecute = True
            ' Returns without waiting for the browser. A missing file association raises an
            ' exception, which is handled below.
            Process.Start(startInfo)

        Catch ex As Exception
            ' The prefix and the caption both go through TradGlob.Traduci with StriLingua and the
            ' TabMsg table, while ex.Message is appended untranslated.
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato :", StriLingua, "TabMsg") + ex.Message, TradGlob.Traduci("Attenzione", StriLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Raggruppa i punti per nome
    Private Function RaggruppaPunti(pointList As List(Of PuntoRilievo)) As List(Of PuntoRaggruppato)
        ' Builds one PuntoRaggruppato for each distinct Nome and attaches each point's snapshot to
        ' it. Every name gets a group even if none of its points has a SnapShot, and an empty
        ' input list returns an empty list.
        Dim puntiRaggruppati As New List(Of PuntoRaggruppato)
        ' The dictionary compares keys with the default case-sensitive rule, so P1 and p1 form two
        ' separate groups even though the final sort ignores case.
        Dim dizionarioPunti As New Dictionary(Of String, PuntoRaggruppato)

        ' An index loop rather than For Each, because the position i is stored with each image and
        ' is used for fallback file names.
        For i As Integer = 0 To pointList.Count - 1
            Dim punto = pointList(i)

            ' Only the first point with a given name sets the group's Descrizione; later points
            ' with the same name join that group without changing it. A Nothing name would make
            ' ContainsKey throw ArgumentNullException.
            If Not dizionarioPunti.ContainsKey(punto.Nome) Then
                dizionarioPunti(punto.Nome) = New PuntoRaggruppato(punto.Nome, punto.Descrizione)
            End If

            ' A point without a snapshot does nothing except create its group.
            If punto.SnapShot IsNot Nothing Then
                Dim nomeFile As String
                ' The fallback name comes from the list position. A snapshot at i = 3 with no
                ' FileImg is named Image_3, which is unique among fallback names.
                If String.IsNullOrEmpty(punto.FileImg) Then
                    nomeFile = $"Image_{i}"
                Else
                    ' Path.GetFileName drops the folder part, so D:\survey\shots\p12.jpg becomes
                    ' p12.jpg. Two FileImg paths that differ only by folder therefore get the same
                    ' nomeFile.
                    nomeFile = Path.GetFileName(punto.FileImg)
                End If
                Dim infoImmagine As New InfoImmagine(punto.SnapShot, nomeFile, i)
                ' Images are appended in list order, so within a group they follow the points'
                ' original order.
                dizionarioPunti(punto.Nome).Immagini.Add(infoImmagine)
            End If
        Next

        ' The Dictionary API does not guarantee an enumeration order, so the values are copied out
        ' and sorted explicitly below.
        For Each coppia In dizionarioPunti
            puntiRaggruppati.Add(coppia.Value)
        Next

        ' OrdinalIgnoreCase compares character codes after case folding, with no culture rules. So
        ' P10 sorts before P2 (character by character), and a sorts before B. List.Sort is
        ' unstable, so two groups whose names differ only in case may come out in either order.
        puntiRaggruppati.Sort(Function(x, y) String.Compare(x.Nome, y.Nome, StringComparison.OrdinalIgnoreCase))

        Return puntiRaggruppati
    End Function

#End Region

#End Region

End Class
