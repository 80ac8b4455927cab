Imports System.IO
Imports System.Text
Imports System.Globalization

Namespace TheiaSDK
    ''' <summary>
    ''' Gestore principale per il controllo del sistema THEIA
    ''' Fornisce un'interfaccia semplificata per le operazioni comuni
    ''' </summary>

    Public Class TheiaManager
        Implements IDisposable

        ' Variabili private
        Private _isInitialized As Boolean = False
        Private _projectLoaded As Boolean = False
        Private _currentProjectPath As String = ""
        Private _currentBaseImage As String = ""
        Private _logFilePath As String = ""

        ' Variabili di sincronizzazione
        Private _disposeLock As New Object()
        Private _isDisposing As Boolean = False

        Dim StriLingua As String

        ''' <summary>
        ''' Indica se il sistema THEIA è stato inizializzato
        ''' </summary>
        Public ReadOnly Property IsInitialized As Boolean
            Get
                ' These properties report False while Dispose is running, so callers stop starting
                ' new work against a library that is being unloaded.
                SyncLock _disposeLock
                    Return _isInitialized AndAlso Not _isDisposing
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Indica se è stato caricato un progetto THEIA
        ''' </summary>
        Public ReadOnly Property IsProjectLoaded As Boolean
            Get
                SyncLock _disposeLock
                    Return _projectLoaded AndAlso Not _isDisposing
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Percorso del progetto attualmente caricato
        ''' </summary>
        Public ReadOnly Property CurrentProjectPath As String
            Get
                ' An empty string is returned during disposal, just as when no project is loaded.
                SyncLock _disposeLock
                    If _isDisposing Then Return ""
                    Return _currentProjectPath
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Nome dell'immagine base attualmente impostata
        ''' </summary>
        Public ReadOnly Property CurrentBaseImage As String
            Get
                SyncLock _disposeLock
                    If _isDisposing Then Return ""
                    Return _currentBaseImage
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Inizializza una nuova istanza del gestore THEIA
        ''' </summary>
        Public Sub New()
            Try
                ' The language code is read first and used by every translated message. If reading
                ' it throws, StriLingua stays Nothing and the log falls back to the temp folder.
                StriLingua = ConfigLib.ConfigManager.GetSetting("Language", "ITA")

                ' Crea il percorso del file di log predefinito
                _logFilePath = Path.Combine(
                    Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                    "TheiaSDK",
                    $"theia_{DateTime.Now:yyyyMMdd_HHmmss}.log")

                ' Crea la directory se non esiste
                Dim logDir As String = Path.GetDirectoryName(_logFilePath)
                If Not Directory.Exists(logDir) Then
                    Directory.CreateDirectory(logDir)
                End If
            Catch ex As Exception
                ' Se fallisce, usa una directory temporanea
                Dim tempDir As String = Path.GetTempPath()
                ' The fallback puts the log straight in the temp folder, with no subfolder, using
                ' the same file-name pattern.
                _logFilePath = Path.Combine(tempDir, $"theia_{DateTime.Now:yyyyMMdd_HHmmss}.log")
            End Try
        End Sub

        ''' <summary>
        ''' Inizializza il sistema THEIA
        ''' </summary>
        ''' <param name="logFilePath">Percorso opzionale per il file di log</param>
        Public Sub Initialize(Optional logFilePath As String = Nothing)
            SyncLock _disposeLock
                If _isDisposing OrElse disposedValue Then
                    Throw New ObjectDisposedException("TheiaManager")
                End If

                ' Verifica se già inizializzato
                If _isInitialized Then
                    Throw New TheiaException(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Il sistema è già stato inizializzato", StriLingua, "TabMsg"))
                End If

                Try
                    ' Carica la libreria THEIA
                    If Not TheiaWrapper.LoadTheiaLibrary() Then
                        Throw New TheiaException(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Impossibile caricare la libreria THEIA", StriLingua, "TabMsg"))
                    End If

                    ' Imposta il file di log
                    If Not String.IsNullOrEmpty(logFilePath) Then
                        ' A path given here overrides the default path chosen in the constructor.
                        _logFilePath = logFilePath
                    End If

                    If Not TheiaWrapper.QCoreSetLogFileSafe(_logFilePath) Then
                        Throw New TheiaException(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Impossibile impostare il file di log", StriLingua, "TabMsg"))
                    End If

                    ' Il prerequisito minimo è soddisfatto
                    _isInitialized = True
                Catch ex As Exception
                    ' Se qualcosa va storto durante l'inizializzazione, scarica la libreria
                    Try
                        ' Any failure after the load, including a failed log-file setup, unloads
                        ' the library, so a later Initialize call starts from scratch.
                        TheiaWrapper.UnloadTheiaLibrary()
                    Catch
                    End Try

                    ' The original message is kept and the cause becomes InnerException. Callers
                    ' see only TheiaException.
                    Throw New TheiaException(ex.Message, ex)
                End Try
            End SyncLock
        End Sub

        ''' <summary>
        ''' Carica un progetto THEIA
        ''' </summary>
        ''' <param name="projectFilePath">Percorso del file di progetto</param>
        ''' <returns>True se il caricamento ha avuto successo</returns>
        Public Function LoadProject(projectFilePath As String) As Boolean
            Try
                ' Verifica che il sistema sia inizializzato
                If Not IsInitialized Then
                    Throw New TheiaException("Il sistema non è stato inizializzato. Chiamare Initialize() prima di caricare un progetto.")
                End If

                ' Verifica che il file esista
                If Not File.Exists(projectFilePath) Then
                    Throw New FileNotFoundException($"Il file di progetto non esiste: {projectFilePath}")
                End If

                ' Carica il progetto
                Dim result = TheiaWrapper.QCoreLoadProjectData(projectFilePath)

                ' Loading a project clears the base image, so SetBaseImage must be called again
                ' before ComputePosition or ComputeEpipolar.
                If result Then
                    _projectLoaded = True
                    _currentProjectPath = projectFilePath
                    _currentBaseImage = ""  ' Reset immagine base
                Else
                    Throw New TheiaException(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Impossibile caricare il progetto", StriLingua, "TabMsg"))
                End If

                Return result
            Catch ex As Exception
                ' Any failure, including a missing file, marks no project as loaded, even if a
                ' previous one had loaded successfully.
                _projectLoaded = False
                _currentProjectPath = ""
                ' Every exception, including FileNotFoundException, reaches the caller wrapped in
                ' a TheiaException.
                Throw New TheiaException(ex.Message, ex)
            End Try
        End Function

        ''' <summary>
        ''' Imposta l'immagine base per i calcoli
        ''' </summary>
        ''' <param name="imageName">Nome dell'immagine base</param>
        ''' <returns>True se l'impostazione ha avuto successo</returns>
        Public Function SetBaseImage(imageName As String) As Boolean
            Try
                ' Verifica che un progetto sia caricato
                If Not IsProjectLoaded Then
                    Throw New TheiaException(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Nessun progetto caricato. Caricare un progetto prima di impostare l'immagine base.", StriLingua, "TabMsg"))
                End If

                ' Verifica che l'immagine sia specificata
                If String.IsNullOrEmpty(imageName) Then
                    Throw New ArgumentException(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Il nome dell'immagine non può essere vuoto", StriLingua, "TabMsg"))
                End If

                ' Imposta l'immagine base
                Dim result = TheiaWrapper.QCoreSetBaseImage(imageName)

                If result Then
                    _currentBaseImage = imageName
                Else
                    Throw New TheiaException(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Impossibile impostare l'immagine base", StriLingua, "TabMsg"))
                End If

                Return result
            Catch ex As Exception
                ' Argument and library errors alike are wrapped in a TheiaException. The previous
                ' base image is kept when setting a new one fails.
                Throw New TheiaException(ex.Message, ex)
            End Try
        End Function

        ''' <summary>
        ''' Calcola la posizione WGS84 per un punto specificato in un'immagine
        ''' </summary>
        ''' <param name="pixelX">Coordinata X del pixel</param>
        ''' <param name="pixelY">Coordinata Y del pixel</param>
        ''' <returns>Risultato del calcolo di posizione</returns>
        Public Function ComputePosition(pixelX As Single, pixelY As Single) As PositionResult
            Return ComputePosition(New PixelCoordinate(pixelX, pixelY))
        End Function

        ''' <summary>
        ''' Calcola la posizione WGS84 per un punto specificato in un'immagine
        ''' </summary>
        ''' <param name="pixelCoord">Coordinate del pixel</param>
        ''' <returns>Risultato del calcolo di posizione</returns>
        Public Function ComputePosition(pixelCoord As PixelCoordinate) As PositionResult
            ' Verifica che l'immagine base sia impostata
            If String.IsNullOrEmpty(_currentBaseImage) Then
                Throw New TheiaException("Nessuna immagine base impostata. Chiamare SetBaseImage() prima del calcolo.")
            End If

            ' Crea la lista di punti immagine
            Dim imagePoints As New List(Of ImagePoint) From {
                New ImagePoint(_currentBaseImage, pixelCoord.X, pixelCoord.Y)
            }

            ' Esegue il calcolo
            Return ComputePositionMultiple(imagePoints)
        End Function

        ''' <summary>
        ''' Calcola la posizione WGS84 per un insieme di punti in varie immagini
        ''' </summary>
        ''' <param name="imagePoints">Lista dei punti da utilizzare per il calcolo</param>
        ''' <returns>Risultato del calcolo di posizione</returns>
        Public Function ComputePositionMultiple(imagePoints As List(Of ImagePoint)) As PositionResult
            Try
                ' Verifica che un progetto sia caricato
                If Not _projectLoaded Then
                    Throw New TheiaException(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Nessun progetto caricato. Caricare un progetto prima del calcolo.", StriLingua, "TabMsg"))
                End If

                ' Verifica che ci siano punti immagine
                If imagePoints Is Nothing OrElse imagePoints.Count = 0 Then
                    Throw New ArgumentException(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("La lista dei punti immagine non può essere vuota", StriLingua, "TabMsg"))
                End If

                ' Verifica che non ci siano troppi punti
                If imagePoints.Count > TheiaWrapper.MAX_IMAGES Then
                    Throw New ArgumentException(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Numero massimo di immagini superato", StriLingua, "TabMsg"))
                End If

                ' Prepara i dati per la chiamata
                Dim pixels As New List(Of Single)()
                Dim imageNames As New List(Of String)()

                ' Pixels are sent as one flat array of X,Y pairs, and the image names as a
                ' comma-joined list in the same order. Pair i must belong to name i. For two
                ' points the array is {x1, y1, x2, y2} and the list is "img1,img2".
                For Each point In imagePoints
                    pixels.Add(point.PixelX)
                    pixels.Add(point.PixelY)
                    imageNames.Add(point.ImageName)
                Next

                ' Unisci i nomi delle immagini con virgole
                Dim imageList As String = String.Join(",", imageNames)

                ' Prepara il buffer per il messaggio NMEA
                Dim nmeaMessage As New StringBuilder(TheiaWrapper.BUFFER_SIZE)

                ' Esegui il calcolo
                Dim result = TheiaWrapper.QCorePositionCompute(nmeaMessage, TheiaWrapper.BUFFER_SIZE, pixels.ToArray(), imageList)

                ' Parsa il risultato
                Dim positionResult = ParsePositionResult(nmeaMessage.ToString(), imagePoints)
                ' The library's return value replaces the flag that ParsePositionResult set. A
                ' message that parsed correctly still counts as failed when the call returns
                ' False.
                positionResult.IsValid = result

                If Not result Then
                    positionResult.ErrorMessage = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Il calcolo della posizione non è riuscito", StriLingua, "TabMsg")
                End If

                Return positionResult
            Catch ex As Exception
                Return New PositionResult() With {
                    .IsValid = False,
                    .ErrorMessage = ex.Message
                }
            End Try
        End Function

        ''' <summary>
        ''' Calcola la linea epipolare in un'immagine target corrispondente a un punto nell'immagine base
        ''' </summary>
        ''' <param name="pixelX">Coordinata X del pixel base</param>
        ''' <param name="pixelY">Coordinata Y del pixel base</param>
        ''' <param name="targetImageName">Nome dell'immagine target</param>
        ''' <returns>Risultato del calcolo epipolare</returns>
        Public Function ComputeEpipolar(pixelX As Single, pixelY As Single, targetImageName As String) As EpipolarResult
            Return ComputeEpipolar(New PixelCoordinate(pixelX, pixelY), targetImageName)
        End Function

        ''' <summary>
        ''' Calcola la linea epipolare in un'immagine target corrispondente a un punto nell'immagine base
        ''' </summary>
        ''' <param name="pixelCoord">Coordinate del pixel base</param>
        ''' <param name="targetImageName">Nome dell'immagine target</param>
        ''' <returns>Risultato del calcolo epipolare</returns>
        Public Function ComputeEpipolar(pixelCoord As PixelCoordinate, targetImageName As String) As EpipolarResult
            ' Like ComputePositionMultiple, this never throws. Failures are reported through
            ' IsValid and ErrorMessage.
            Dim result As New EpipolarResult()

            Try
                ' Verifica che un progetto sia caricato
                If Not _projectLoaded Then
                    Throw New TheiaException("Nessun progetto caricato. Caricare un progetto prima del calcolo epipolare.")
                End If

                ' Verifica che l'immagine base sia impostata
                If String.IsNullOrEmpty(_currentBaseImage) Then
                    Throw New TheiaException("Nessuna immagine base impostata. Chiamare SetBaseImage() prima del calcolo.")
                End If

                ' Verifica che l'immagine target sia specificata
                If String.IsNullOrEmpty(targetImageName) Then
                    Throw New ArgumentException("Il nome dell'immagine target non può essere vuoto")
                End If

                ' Prepara i parametri per la chiamata
                Dim epipolar(2) As Single

                ' Esegue il calcolo
                Dim pixelBase() As Single = New Single() {pixelCoord.X, pixelCoord.Y}
                ' The three values are the coefficients of the line a*x + b*y + c = 0 in the
                ' target image's pixels. Every later step relies on this form.
                If TheiaWrapper.QCoreEpipolarCompute(epipolar, pixelBase, targetImageName) Then
                    ' Imposta i risultati
                    result.IsValid = True
                    result.A = epipolar(0)
                    result.B = epipolar(1)
                    result.C = epipolar(2)
                    result.BaseImageName = _currentBaseImage
                    result.TargetImageName = targetImageName
                    result.BasePixel = pixelCoord

                    ' Calcola i punti di campionamento sulla linea epipolare
                    result.SamplePoints = CalculateEpipolarPoints(epipolar(0), epipolar(1), epipolar(2))

                    ' Calcola le intersezioni con i bordi dell'immagine
                    result.BorderIntersections = CalculateBorderIntersections(epipolar(0), epipolar(1), epipolar(2))
                Else
                    ' Calcolo fallito
                    result.IsValid = False
                    result.ErrorMessage = "Calcolo della linea epipolare fallito"
                End If
            Catch ex As Exception
                result.IsValid = False
                result.ErrorMessage = ex.Message
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Calcola punti equidistanti sulla linea epipolare
        ''' </summary>
        Private Function CalculateEpipolarPoints(a As Single, b As Single, c As Single, Optional imageWidth As Integer = 1920, Optional imageHeight As Integer = 1080) As List(Of PixelCoordinate)
            Dim points As New List(Of PixelCoordinate)

            ' A b near zero would make y = -(a*x + c)/b explode, so the line is sampled along X
            ' only when b is clearly nonzero. With the default width, stepX is 1920/20 = 96,
            ' giving 21 columns from 0 to 1920. Columns whose y falls outside 0..imageHeight are
            ' dropped.
            If Math.Abs(b) > 0.0001 Then
                ' Campionamento lungo l'asse X
                Dim stepX As Integer = CInt(imageWidth / 20)
                For x As Integer = 0 To imageWidth Step stepX
                    Dim y As Single = -(a * x + c) / b
                    ' Verifica che il punto sia all'interno dell'immagine
                    If y >= 0 AndAlso y <= imageHeight Then
                        points.Add(New PixelCoordinate(x, y))
                    End If
                Next
            ElseIf Math.Abs(a) > 0.0001 Then
                ' Linea verticale: campionamento lungo l'asse Y
                Dim lineX As Single = -c / a
                If lineX >= 0 AndAlso lineX <= imageWidth Then
                    Dim stepY As Integer = CInt(imageHeight / 20)
                    For lineY As Integer = 0 To imageHeight Step stepY
                        points.Add(New PixelCoordinate(lineX, lineY))
                    Next
                End If
            End If

            Return points
        End Function

        ''' <summary>
        ''' Calcola le intersezioni della linea epipolare con i bordi dell'immagine
        ''' </summary>
        Private Function CalculateBorderIntersections(a As Single, b As Single, c As Single, Optional imageWidth As Integer = 1920, Optional imageHeight As Integer = 1080) As List(Of PixelCoordinate)
            Dim intersections As New List(Of PixelCoordinate)

            ' Intersezione con il bordo superiore (y=0)
            If Math.Abs(a) > 0.0001 Then
                ' With y = 0, a*x + c = 0 gives x = -c/a. Only crossings inside 0..imageWidth
                ' count as border points.
                Dim x As Single = -c / a
                If x >= 0 AndAlso x <= imageWidth Then
                    intersections.Add(New PixelCoordinate(x, 0))
                End If
            End If

            ' Intersezione con il bordo inferiore (y=imageHeight)
            If Math.Abs(a) > 0.0001 Then
                ' For the line a*x + b*y + c = 0 with y = imageHeight, x = -(b*H + c)/a. For
                ' example, a=1, b=1, c=-1500, H=1080 gives x = 420, which is kept because 0 <= 420
                ' <= 1920.
                Dim x As Single = -(b * imageHeight + c) / a
                If x >= 0 AndAlso x <= imageWidth Then
                    intersections.Add(New PixelCoordinate(x, imageHeight))
                End If
            End If

            ' Intersezione con il bordo sinistro (x=0)
            If Math.Abs(b) > 0.0001 Then
                Dim y As Single = -c / b
                If y >= 0 AndAlso y <= imageHeight Then
                    intersections.Add(New PixelCoordinate(0, y))
                End If
            End If

            ' Intersezione con il bordo destro (x=imageWidth)
            If Math.Abs(b) > 0.0001 Then
                Dim y As Single = -(a * imageWidth + c) / b
                If y >= 0 AndAlso y <= imageHeight Then
                    intersections.Add(New PixelCoordinate(imageWidth, y))
                End If
            End If

            ' Rimuove i punti duplicati
            Return intersections.GroupBy(Function(p) New With {Key p.X, Key p.Y}).Select(Function(g) g.First()).ToList()
        End Function

        ''' <summary>
        ''' Trova il punto sulla linea epipolare più vicino a un punto target (correzione della linea epipolare)
        ''' </summary>
        ''' <param name="epipolarResult">Risultato epipolare</param>
        ''' <param name="targetPoint">Punto target</param>
        ''' <returns>Punto più vicino sulla linea epipolare</returns>
        Public Function FindClosestPointOnEpipolar(epipolarResult As EpipolarResult, targetPoint As PixelCoordinate) As PixelCoordinate
            ' Only a valid result carries usable coefficients.
            If Not epipolarResult.IsValid Then
                Throw New ArgumentException("Risultato epipolare non valido")
            End If

            ' Ottiene i coefficienti della retta
            Dim a As Single = epipolarResult.A
            Dim b As Single = epipolarResult.B
            Dim c As Single = epipolarResult.C

            ' Calcola il punto più vicino sulla retta
            ' Formula: x' = (b*(b*x - a*y) - a*c)/(a² + b²)
            '          y' = (a*(-b*x + a*y) - b*c)/(a² + b²)
            Dim denominator As Single = a * a + b * b

            ' When a and b are both near zero there is no usable line, so the input point comes
            ' back unchanged instead of being divided by a near-zero value.
            If Math.Abs(denominator) < 0.0001 Then
                ' Coefficienti troppo piccoli, ritorna il punto originale
                Return targetPoint
            End If

            ' This projects the point onto the line along the normal (a, b). For example, with the
            ' line x = 100 (a=1, b=0, c=-100) and the point (30, 50), the result is (100, 50).
            Dim closestX As Single = (b * (b * targetPoint.X - a * targetPoint.Y) - a * c) / denominator
            Dim closestY As Single = (a * (-b * targetPoint.X + a * targetPoint.Y) - b * c) / denominator

            Return New PixelCoordinate(closestX, closestY)
        End Function

        ''' <summary>
        ''' Ottiene la versione della libreria THEIA
        ''' </summary>
        ''' <returns>Stringa con la versione</returns>
        Public Function GetVersion() As String
            Try
                Dim versionBuffer As New StringBuilder(256)
                ' The buffer capacity is passed as the size limit. Any failure returns a
                ' translated text instead of throwing.
                TheiaWrapper.QCoreVersion(versionBuffer, versionBuffer.Capacity)
                Return versionBuffer.ToString()
            Catch ex As Exception
                Return Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Versione non disponibile", StriLingua, "TabMsg")
            End Try
        End Function

        ' Metodi di utilità privati
        Private Function ParsePositionResult(nmeaMessage As String, originalPoints As List(Of ImagePoint)) As PositionResult
            Dim result As New PositionResult With {
                .RawMessage = nmeaMessage,
                .ImagePoints = originalPoints
            }

            Try
                ' Formato: $POSIM,lat,lon,hgt,lats,lons,hgts,tipo*CS
                nmeaMessage = nmeaMessage.Trim().TrimEnd(vbCrLf.ToCharArray())

                If Not nmeaMessage.StartsWith("$POSIM") Then
                    result.ErrorMessage = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Formato messaggio non valido", StriLingua, "TabMsg")
                    Return result
                End If

                ' Rimuovi il checksum
                Dim csIndex = nmeaMessage.IndexOf("*")
                ' The check is "> 0" rather than ">= 0"; since the message starts with "$POSIM", a
                ' "*" can never be at index 0.
                If csIndex > 0 Then
                    nmeaMessage = nmeaMessage.Substring(0, csIndex)
                End If

                ' Dividi in campi
                Dim fields = nmeaMessage.Split(","c)
                ' After the checksum is cut, the message "$POSIM,lat,lon,hgt,lats,lons,hgts,tipo"
                ' splits into 8 fields. Field 0 is the header, so fields 1 to 7 must all exist.
                If fields.Length < 8 Then
                    result.ErrorMessage = Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Numero di campi insufficiente nel messaggio", StriLingua, "TabMsg")
                    Return result
                End If

                ' Estrai i dati
                Dim culture As CultureInfo = CultureInfo.InvariantCulture
                result.Latitude = Double.Parse(fields(1), culture)
                result.Longitude = Double.Parse(fields(2), culture)
                result.Height = Double.Parse(fields(3), culture)
                result.LatitudeStdDev = Double.Parse(fields(4), culture)
                result.LongitudeStdDev = Double.Parse(fields(5), culture)
                result.HeightStdDev = Double.Parse(fields(6), culture)
                ' An empty type field yields Chr(0) instead of throwing.
                result.MatchingType = fields(7).FirstOrDefault()
                result.IsValid = True
            Catch ex As Exception
                result.ErrorMessage = ex.Message
                result.IsValid = False
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Rilascia le risorse utilizzate dal gestore THEIA
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Acquisisci il lock in questa versione del Dispose
            SyncLock _disposeLock
                ' Se già disposing o disposed, esci immediatamente
                If disposedValue OrElse _isDisposing Then
                    Return
                End If

                ' Imposta il flag che stiamo avviando il processo di disposing
                _isDisposing = True
            End SyncLock

            Try
                ' Managed state is cleared only on an explicit Dispose call. The library is
                ' unloaded in both cases.
                If disposing Then
                    ' Rilascia lo stato gestito
                    _currentProjectPath = ""
                    _currentBaseImage = ""
                    _projectLoaded = False
                End If

                ' Scarica la libreria se era stata inizializzata
                If _isInitialized Then
                    Try
                        TheiaWrapper.UnloadTheiaLibrary()
                    Catch ex As Exception
                    Finally
                        ' The flag is cleared even when unloading throws, so the library is never
                        ' unloaded a second time.
                        _isInitialized = False
                    End Try
                End If
            Finally
                ' Segna come completato il processo di dispose
                SyncLock _disposeLock
                    ' From here on, disposedValue blocks any further Dispose. _isDisposing goes
                    ' back to False, so the properties read the cleared flags again.
                    disposedValue = True
                    _isDisposing = False
                End SyncLock
            End Try
        End Sub

        ''' <summary>
        ''' Rilascia le risorse utilizzate dal gestore THEIA (implementazione IDisposable)
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' This is set only at the end of Dispose and checked at its start, so the unload runs at
        ''' most once.
        ''' </summary>
        Private disposedValue As Boolean 'Per rilevare chiamate ridondanti
    End Class

    ''' <summary>
    ''' Coordinate di un pixel in un'immagine
    ''' </summary>
    Public Structure PixelCoordinate
        ''' <summary>
        ''' Coordinata X del pixel
        ''' </summary>
        Public X As Single

        ''' <summary>
        ''' Coordinata Y del pixel
        ''' </summary>
        Public Y As Single

        ''' <summary>
        ''' Inizializza una nuova istanza della struttura PixelCoordinate
        ''' </summary>
        ''' <param name="x">Coordinata X</param>
        ''' <param name="y">Coordinata Y</param>
        Public Sub New(x As Single, y As Single)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure

    ''' <summary>
    ''' Risultato del calcolo di posizione
    ''' </summary>
    Public Class PositionResult
        ''' <summary>
        ''' Latitudine WGS84 (gradi)
        ''' </summary>
        Public Property Latitude As Double

        ''' <summary>
        ''' Longitudine WGS84 (gradi)
        ''' </summary>
        Public Property Longitude As Double

        ''' <summary>
        ''' Altitudine WGS84 (metri)
        ''' </summary>
        Public Property Height As Double

        ''' <summary>
        ''' Deviazione standard della latitudine (metri)
        ''' </summary>
        Public Property LatitudeStdDev As Double

        ''' <summary>
        ''' Deviazione standard della longitudine (metri)
        ''' </summary>
        Public Property LongitudeStdDev As Double

        ''' <summary>
        ''' Deviazione standard dell'altitudine (metri)
        ''' </summary>
        Public Property HeightStdDev As Double

        ''' <summary>
        ''' Tipo di matching utilizzato
        ''' </summary>
        Public Property MatchingType As Char

        ''' <summary>
        ''' Lista dei punti immagine utilizzati per il calcolo
        ''' </summary>
        Public Property ImagePoints As List(Of ImagePoint)

        ''' <summary>
        ''' Messaggio NMEA grezzo
        ''' </summary>
        Public Property RawMessage As String

        ''' <summary>
        ''' Data e ora del calcolo
        ''' </summary>
        Public Property ComputationTime As DateTime

        ''' <summary>
        ''' Indica se il calcolo ha avuto successo
        ''' </summary>
        Public Property IsValid As Boolean

        ''' <summary>
        ''' Messaggio di errore in caso di fallimento
        ''' </summary>
        Public Property ErrorMessage As String

        ''' <summary>
        ''' Inizializza una nuova istanza della classe PositionResult
        ''' </summary>
        Public Sub New()
            ImagePoints = New List(Of ImagePoint)()
            ' The timestamp is set when the result object is built, which happens after the
            ' library call returns, not when the computation starts.
            ComputationTime = DateTime.Now
            IsValid = False
        End Sub

        ''' <summary>
        ''' Ritorna una rappresentazione testuale del risultato
        ''' </summary>
        Public Overrides Function ToString() As String
            ' Degrees are printed with 8 decimals and metres with 3. The three ± values are the
            ' latitude, longitude and height standard deviations, in that order.
            If IsValid Then
                Return String.Format(
                    "Lat: {0:F8}°, Lon: {1:F8}°, Alt: {2:F3}m (±{3:F3}m, ±{4:F3}m, ±{5:F3}m)",
                    Latitude, Longitude, Height, LatitudeStdDev, LongitudeStdDev, HeightStdDev)
            Else
                Return $"Calcolo non valido: {ErrorMessage}"
            End If
        End Function
    End Class

    ''' <summary>
    ''' Coordinate di un punto in un'immagine specifica
    ''' </summary>
    Public Class ImagePoint
        ''' <summary>
        ''' Nome dell'immagine
        ''' </summary>
        Public Property ImageName As String

        ''' <summary>
        ''' Coordinata X del pixel
        ''' </summary>
        Public Property PixelX As Single

        ''' <summary>
        ''' Coordinata Y del pixel
        ''' </summary>
        Public Property PixelY As Single

        ''' <summary>
        ''' Inizializza una nuova istanza della classe ImagePoint
        ''' </summary>
        Public Sub New(imageName As String, x As Single, y As Single)
            Me.ImageName = imageName
            Me.PixelX = x
            Me.PixelY = y
        End Sub
    End Class

    ''' <summary>
    ''' Stato del sistema THEIA
    ''' </summary>
    Public Class SystemStatus
        ''' <summary>
        ''' Indica se i dati IMU sono disponibili
        ''' </summary>
        Public Property IMUDataReceived As Boolean

        ''' <summary>
        ''' Indica se i dati vision pose sono disponibili
        ''' </summary>
        Public Property VisionDataReceived As Boolean

        ''' <summary>
        ''' Indica se i dati sono corretti (CRC ok)
        ''' </summary>
        Public Property DataCRCOk As Boolean

        ''' <summary>
        ''' Indica se il sistema è in fase di cattura
        ''' </summary>
        Public Property InCapturePhase As Boolean

        ''' <summary>
        ''' Indica se il sistema è in fase di calibrazione
        ''' </summary>
        Public Property InCalibrationPhase As Boolean

        ''' <summary>
        ''' Ora dell'ultimo aggiornamento di stato
        ''' </summary>
        Public Property LastUpdateTime As DateTime

        ''' <summary>
        ''' Inizializza una nuova istanza della classe SystemStatus
        ''' </summary>
        Public Sub New()
            LastUpdateTime = DateTime.Now
        End Sub
    End Class

    ''' <summary>
    ''' Eccezione specifica per il sistema THEIA
    ''' </summary>
    Public Class TheiaException
        Inherits Exception

        ''' <summary>
        ''' Codice di errore (se disponibile)
        ''' </summary>
        Public Property ErrorCode As Integer

        ''' <summary>
        ''' Inizializza una nuova istanza della classe TheiaException
        ''' </summary>
        ''' <param name="message">Messaggio di errore</param>
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        ''' <summary>
        ''' Inizializza una nuova istanza della classe TheiaException
        ''' </summary>
        ''' <param name="message">Messaggio di errore</param>
        ''' <param name="errorCode">Codice di errore</param>
        Public Sub New(message As String, errorCode As Integer)
            MyBase.New(message)
            Me.ErrorCode = errorCode
        End Sub

        ''' <summary>
        ''' Inizializza una nuova istanza della classe TheiaException
        ''' </summary>
        ''' <param name="message">Messaggio di errore</param>
        ''' <param name="innerException">Eccezione interna</param>
        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class
End Namespace
