' Downloads an encrypted connection record over HTTP with Basic authentication, decrypts it with
' AES using a key derived from a password and salt, and turns the pipe-separated plaintext into a
' MySQL connection string. GetConnectionStringFromUrl fetches and checks the text, then passes it
' to DecryptConnectionString. A caller then gives the result to ParseConnectionString and passes
' that dictionary to CreateMySqlConnectionString. SaveEncryptedConnectionToFile stores the
' still-encrypted text. Every public member except CreateMySqlConnectionString replaces any
' failure with a plain Exception whose message is prefixed, so only the inner message text
' survives.
Imports System
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text

Public Class DatabaseConnectionManager

    ''' <summary>
    ''' This PBKDF2 iteration count must match the one used when encrypting, or the derived key and
    ''' IV differ and decryption fails.
    ''' </summary>
    Private Const ITERATIONS As Integer = 10000

    Public Shared Function DecryptConnectionString(encryptedString As String, password As String, SALT As String) As String
        Try
            Dim saltBytes() As Byte = Encoding.UTF8.GetBytes(SALT)

            ' The salt is the UTF-8 bytes of SALT as given. Two successive GetBytes calls read one
            ' continuous derived stream: the first 32 bytes become the AES-256 key and the next 16
            ' become the IV. The same password and salt therefore always give the same key and IV.
            Using pbkdf2 As New Rfc2898DeriveBytes(password, saltBytes, ITERATIONS, HashAlgorithmName.SHA256)
                Dim keyBytes() As Byte = pbkdf2.GetBytes(32)
                Dim ivBytes() As Byte = pbkdf2.GetBytes(16)

                Using aesAlg As Aes = Aes.Create()
                    aesAlg.Key = keyBytes
                    aesAlg.IV = ivBytes
                    aesAlg.Mode = CipherMode.CBC
                    aesAlg.Padding = PaddingMode.PKCS7

                    ' Invalid Base64 throws here, and a wrong key or altered data throws while the
                    ' stream is read. The Catch below rewraps either error.
                    Dim encryptedBytes() As Byte = Convert.FromBase64String(encryptedString)

                    Using decryptor As ICryptoTransform = aesAlg.CreateDecryptor()
                        Using msDecrypt As New MemoryStream(encryptedBytes)
                            Using csDecrypt As New CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read)
                                Using srDecrypt As New StreamReader(csDecrypt)
                                    ' StreamReader honours a byte order mark if one is present and
                                    ' otherwise reads the plaintext as UTF-8.
                                    Return srDecrypt.ReadToEnd()
                                End Using
                            End Using
                        End Using
                    End Using
                End Using
            End Using

        Catch ex As Exception
            Throw New Exception($"Error while de-encoding: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Writes the ciphertext unchanged and replaces any existing file at filePath.
    ''' </summary>
    Public Shared Sub SaveEncryptedConnectionToFile(encryptedString As String, filePath As String)
        Try
            File.WriteAllText(filePath, encryptedString, Encoding.UTF8)
        Catch ex As Exception
            Throw New Exception($"Error while file saving: {ex.Message}")
        End Try
    End Sub

    Public Shared Function GetConnectionStringFromUrl(url As String, encryptionPassword As String,
                                                      webUsername As String, webPassword As String, SALT As String) As String
        Try
            Dim request As HttpWebRequest = CType(HttpWebRequest.Create(url), HttpWebRequest)
            request.Method = "GET"
            request.Timeout = 15000
            request.UserAgent = "DatabaseConnectionManager/1.0"
            request.KeepAlive = False

            ' The Basic authentication value is "username:password" encoded as UTF-8 and then
            ' Base64.
            Dim credentials As String = Convert.ToBase64String(Encoding.UTF8.GetBytes($"{webUsername}:{webPassword}"))
            request.Headers.Add("Authorization", $"Basic {credentials}")

            ' These ServicePointManager settings are process-wide, so they also govern later
            ' requests made elsewhere in the process.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateApacheCertificate

            request.Headers.Add("Cache-Control", "no-cache")
            request.Headers.Add("Pragma", "no-cache")

            ' GetResponse throws a WebException for 4xx and 5xx statuses, so the OK check only
            ' sees non-OK statuses that do not throw. Error statuses are mapped in the
            ' WebException handler.
            Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)

                If response.StatusCode <> HttpStatusCode.OK Then
                    Throw New Exception($"Apache server response: {response.StatusCode} - {response.StatusDescription}")
                End If

                Dim contentType As String = response.ContentType
                ' Only content types containing both "text/html" and "error" are rejected here.
                ' Ordinary HTML pages are caught by the body check below.
                If Not String.IsNullOrEmpty(contentType) AndAlso
               contentType.Contains("text/html") AndAlso contentType.Contains("error") Then
                    Throw New Exception($"The server returned an error page instead of the file")
                End If

                Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                    Dim encryptedString As String = reader.ReadToEnd().Trim()

                    If String.IsNullOrWhiteSpace(encryptedString) Then
                        Throw New Exception("The recovered file is empty")
                    End If

                    If encryptedString.ToLower().Contains("<html>") OrElse
                   encryptedString.ToLower().Contains("<!doctype") Then
                        Throw New Exception($"The server returned an HTML page instead of the encrypted file")
                    End If

                    ' Decodes the whole string once only to test it, and DecryptConnectionString
                    ' decodes it again.
                    If Not IsValidBase64String(encryptedString) Then
                        Throw New Exception("The file contents are not a valid encrypted string")
                    End If

                    Return DecryptConnectionString(encryptedString, encryptionPassword, SALT)
                End Using
            End Using

        Catch ex As WebException
            ' Maps common HTTP error statuses to specific hints. Without a response, such as on a
            ' timeout or DNS failure, the generic message is kept.
            Dim errorMessage As String = "Apache connection error"

            If ex.Response IsNot Nothing Then
                Dim httpResponse As HttpWebResponse = CType(ex.Response, HttpWebResponse)
                Select Case httpResponse.StatusCode
                    Case HttpStatusCode.Unauthorized
                        errorMessage = "Invalid Apache credentials - Check username/password for .htpasswd"
                    Case HttpStatusCode.Forbidden
                        errorMessage = "Access denied by Apache configuration - Check .htaccess"
                    Case HttpStatusCode.NotFound
                        errorMessage = "File not found on Apache server - Check path"
                    Case HttpStatusCode.InternalServerError
                        errorMessage = "Apache Internal Server Error - Check Apache Logs"
                    Case Else
                        errorMessage = $"Errore HTTP Apache: {httpResponse.StatusCode} - {httpResponse.StatusDescription}"
                End Select
            End If

            Throw New Exception($"{errorMessage}: {ex.Message}")
        Catch ex As Exception
            ' Exceptions thrown inside the Try, including those already wrapped by
            ' DecryptConnectionString, end up here and gain a second prefix.
            Throw New Exception($"Error while Apache connection: {ex.Message}")
        End Try
    End Function

    Private Shared Function ValidateApacheCertificate(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate,
                                              chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        ' Accepts the server certificate only when the platform reported no policy errors, so a
        ' name mismatch or an untrusted chain fails the request.
        If sslPolicyErrors = System.Net.Security.SslPolicyErrors.None Then
            Return True
        End If
        Return False
    End Function
    Private Shared Function IsValidBase64String(s As String) As Boolean
        Try
            Convert.FromBase64String(s)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Expects exactly seven "|"-separated fields in the order Database, Username, Password, Host,
    ''' Port, Timeout, Charset. A value containing "|" changes the count and is rejected. For
    ''' example, "shop|app|pw|db1|3306|30|utf8mb4" yields Host "db1" and Port "3306". A null input
    ''' throws from Split and is reported through the same wrapper.
    ''' </summary>
    Public Shared Function ParseConnectionString(connectionString As String) As Dictionary(Of String, String)
        Dim parameters As New Dictionary(Of String, String)

        Try
            Dim parts() As String = connectionString.Split("|"c)

            If parts.Length = 7 Then
                parameters("Database") = parts(0)
                parameters("Username") = parts(1)
                parameters("Password") = parts(2)
                parameters("Host") = parts(3)
                parameters("Port") = parts(4)
                parameters("Timeout") = parts(5)
                parameters("Charset") = parts(6)
            Else
                Throw New ArgumentException("Invalid connection string format")
            End If

            Return parameters
        Catch ex As Exception
            Throw New Exception($"Error parsing string: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Requires all seven keys produced by ParseConnectionString, and a missing key throws
    ''' KeyNotFoundException without wrapping. Values are inserted without quoting. Continuing the
    ''' example above, the result begins "Server=db1;Port=3306;Database=shop;Uid=app;" and always
    ''' ends with SslMode=Required.
    ''' </summary>
    Public Shared Function CreateMySqlConnectionString(parameters As Dictionary(Of String, String)) As String
        Return $"Server={parameters("Host")};Port={parameters("Port")};Database={parameters("Database")};" &
           $"Uid={parameters("Username")};Pwd={parameters("Password")};Connection Timeout={parameters("Timeout")};" &
           $"Charset={parameters("Charset")};SslMode=Required;"
    End Function

End Class
