' Drives the sending of invoice registration records to the AEAT SOAP service, plus two auxiliary
' console modes. Main picks a mode from the command line: export the composed XML of non-pending
' records, run a query-and-generate pass, or, by default, RunAsync. RunAsync reads pending
' records, has DemoAlta generate and store each one, and passes the result to EnviarSoapAsync.
' EnviarSoapAsync loads the client certificate once into a shared field, posts the XML over up to
' three transports in turn, and classifies the reply into a four-digit code; for selected
' rejection codes it edits the record, recomputes its hash and resends. The XML helpers parse a
' string, patch elements by local name regardless of namespace prefix, and return the input
' unchanged when parsing fails.
Imports System.Data.SQLite
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Security.Cryptography
Imports System.Text.Json
Imports System.Xml
Imports System.Security.Cryptography.X509Certificates
Imports System.Text

Module VerifactuOrchestrator

    ''' <summary>
    ''' Connection string built on the first ConnStr call and reused for the rest of the process.
    ''' Nothing means it has not been built yet.
    ''' </summary>
    Private _connStrCached As String

    ''' <summary>
    ''' Win32 call that attaches a new console to the process; it is used only when /console is
    ''' passed.
    ''' </summary>
    Private Declare Function AllocConsole Lib "kernel32.dll" () As Boolean

    ''' <summary>
    ''' Client certificate shared by every EnviarSoapAsync call. It is loaded on first use and never
    ''' reset, so a certificate changed in storage is only picked up by a new process.
    ''' </summary>
    Private _cert As X509Certificate2 = Nothing   ' Lo cargamos una sola vez

    ''' <summary>
    ''' Entry point. It runs exactly one mode and blocks on the async ones with
    ''' GetAwaiter().GetResult(), so exceptions surface with their own type instead of wrapped in an
    ''' AggregateException.
    ''' </summary>
    <STAThread>
    Public Sub Main()

        Dim args = Environment.GetCommandLineArgs()

        Dim showConsole As Boolean = False
        Dim startMode As String = Nothing
        ' Index 0 holds the executable path, so the scan starts at 1. The switches match
        ' case-insensitively.
        For i As Integer = 1 To args.Length - 1
            If String.Equals(args(i), "/console", StringComparison.OrdinalIgnoreCase) Then
                showConsole = True
            ElseIf String.Equals(args(i), "/export", StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(args(i), "/consultas", StringComparison.OrdinalIgnoreCase) Then
                ' Stored lower-cased so the comparisons below can be exact. When both mode
                ' switches are given, the later one on the command line wins.
                startMode = args(i).ToLowerInvariant()
            End If
        Next

        ' Without /console both standard writers are replaced by TextWriter.Null, so every
        ' Console.WriteLine in this module becomes a no-op. A failure of either call is ignored.
        If showConsole Then
            Try
                AllocConsole()
            Catch
            End Try
        Else
            Try
                Console.SetOut(TextWriter.Null)
                Console.SetError(TextWriter.Null)
            Catch
            End Try
        End If

        ' Without a mode switch (or with only /console), control falls through to RunAsync, the
        ' normal send pass.
        If startMode = "/export" Then
            ExportAllXmlAsync().GetAwaiter().GetResult()
        ElseIf startMode = "/consultas" Then
            ' The /consultas mode passes the queried record to GenerarAltaYGuardar only when the
            ' query returned something.
            Dim consultedAlta = dbUtils.ConsultasFacturas()
            If consultedAlta IsNot Nothing Then DemoAlta.GenerarAltaYGuardar(consultedAlta)
        Else
            RunAsync().GetAwaiter().GetResult()
        End If
    End Sub

    ''' <summary>
    ''' Prints the parsed connection-string fields, then opens one connection as a reachability
    ''' check. Any failure is printed with its first inner message and rethrown; RunAsync catches it
    ''' and aborts before querying.
    ''' </summary>
    Private Sub DumpAndTestConnection()
        ' --- Conexión con System.Data.SQLite (SQLite) ---
        Dim cs = ConnStr()
        Dim b = New SQLiteConnectionStringBuilder(cs)    ' Si ConnStr es PostgreSQL, cambia a NpgsqlConnectionStringBuilder + NpgsqlConnection
        Console.WriteLine("····· Datos de conexión PostgreSQL ·····")
        Console.WriteLine($" DataSource..: {b.DataSource}")
        Console.WriteLine($" Version.....: {b.Version}")
        Console.WriteLine($" ForeignKeys.: {b.ForeignKeys}")
        Console.WriteLine("·······································")
        Try
            Using conn = New SQLiteConnection(cs)
                conn.Open()
                Console.WriteLine("✔ Conexión a PostgreSQL OK.")
            End Using
        Catch ex As Exception
            Console.WriteLine("✖ ERROR al conectar a PostgreSQL:")
            Console.WriteLine($"  {ex.GetType().Name}: {ex.Message}")
            If ex.InnerException IsNot Nothing Then
                Console.WriteLine($"  Inner: {ex.InnerException.Message}")
            End If
            ' Rethrows the original exception. RunAsync relies on the throw itself, not on the
            ' message, to stop.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Marker path under the machine-wide application data folder, in a subfolder named after the
    ''' process's friendly name. GetVerifactuSoapUrl only checks whether the file exists; its
    ''' content is never read here.
    ''' </summary>
    Private Function GetCutoverMarkerPath() As String
        Dim commonAppData = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        Dim appName = AppDomain.CurrentDomain.FriendlyName
        Return Path.Combine(commonAppData, appName, "verifactu_cutover.flag")
    End Function

    ''' <summary>
    ''' Picks the production or pre-production endpoint. The order is: environment override, then
    ''' the local marker, then network time compared with the cutover constant. Once the date
    ''' selects production, the marker makes that choice stick for later runs, even if network time
    ''' fails later.
    ''' </summary>
    Private Function GetVerifactuSoapUrl() As String
        ' A non-blank VERIFACTU_SOAP_URL bypasses all date logic; surrounding whitespace is
        ' trimmed.
        Dim overrideUrl = Environment.GetEnvironmentVariable("VERIFACTU_SOAP_URL")
        If Not String.IsNullOrWhiteSpace(overrideUrl) Then
            Return overrideUrl.Trim()
        End If

        Dim realCutover = New DateTime(2026, 1, 1)
        Dim markerPath = GetCutoverMarkerPath()

        ' Si ya pasamos alguna vez la fecha real, guardamos un marcador local.
        If File.Exists(markerPath) Then
            ' The marker skips the network time query, so once it exists the endpoint choice no
            ' longer depends on time being reachable.
            Return "https://www1.agenciatributaria.gob.es/wlpl/TIKE-CONT/ws/SistemaFacturacion/VerifactuSOAP"
        End If

        ' Comprobamos hora contra servidor NTP real para saber si estamos en/producción.
        Dim hoy As DateTime
        ' Only the date part is compared. Any exception from GetNetworkTime keeps the
        ' pre-production endpoint.
        Try
            hoy = utils.GetNetworkTime().Date
        Catch
            ' Si falla NTP, nos quedamos en preproducción (seguro para pruebas).
            Return "https://prewww1.aeat.es/wlpl/TIKE-CONT/ws/SistemaFacturacion/VerifactuSOAP"
        End Try

        ' The test is >=, so a network date equal to the cutover date already counts. The marker
        ' then records that date in yyyy-MM-dd form.
        If hoy >= realCutover Then
            ' Failures to create the folder or write the marker are swallowed. The production URL
            ' is still returned this time, and the date check simply repeats on the next run.
            Try
                Directory.CreateDirectory(Path.GetDirectoryName(markerPath))
                File.WriteAllText(markerPath, $"cutover={hoy:yyyy-MM-dd}")
            Catch
            End Try
            Return "https://www1.agenciatributaria.gob.es/wlpl/TIKE-CONT/ws/SistemaFacturacion/VerifactuSOAP"
        End If

        Return "https://prewww1.aeat.es/wlpl/TIKE-CONT/ws/SistemaFacturacion/VerifactuSOAP"
    End Function

    ''' <summary>
    ''' Logs identifying fields of the client certificate: subject, thumbprint, validity and whether
    ''' a private key is present. It prints no key material and accepts Nothing.
    ''' </summary>
    Private Sub DumpCertificateInfo(cert As X509Certificate2)
        If cert Is Nothing Then
            Console.WriteLine("⚠ DumpCertificateInfo: cert = Nothing")
            Return
        End If

        Console.WriteLine("===== CERTIFICADO CLIENTE =====")
        Console.WriteLine(" Subject.....: " & cert.Subject)
        Console.WriteLine(" Thumbprint..: " & cert.Thumbprint)
        Console.WriteLine(" NotBefore...: " & cert.NotBefore)
        Console.WriteLine(" NotAfter....: " & cert.NotAfter)
        Console.WriteLine(" HasPrivKey..: " & cert.HasPrivateKey)
        Console.WriteLine(" Algoritmo...: " & cert.GetKeyAlgorithm())
        Console.WriteLine("================================")
    End Sub

    ''' <summary>
    ''' Flattens an exception chain into one line, at most 8 levels deep. Example: an
    ''' HttpRequestException wrapping a SocketException gives "HttpRequestException: msg1 | Inner1:
    ''' SocketException: msg2".
    ''' </summary>
    Private Function BuildExceptionDetail(ex As Exception) As String
        Dim sb As New StringBuilder()
        Dim current = ex
        Dim level = 0

        While current IsNot Nothing AndAlso level < 8
            If level > 0 Then sb.Append(" | Inner").Append(level).Append(": ")
            sb.Append(current.GetType().Name).Append(": ").Append(current.Message)
            current = current.InnerException
            level += 1
        End While

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' First fallback transport: a synchronous HttpWebRequest POST carrying the client certificate.
    ''' It returns (status code, status description, body, 2xx flag), the same shape as the external
    ''' helper, so EnviarSoapAsync treats both alike.
    ''' </summary>
    Private Function SendSoapWithHttpWebRequest(url As String, payload As String, cert As X509Certificate2) As (Integer, String, String, Boolean)
        Dim bytes = Encoding.UTF8.GetBytes(payload)
        Dim request = DirectCast(WebRequest.Create(url), HttpWebRequest)
        request.Method = "POST"
        request.ContentType = "text/xml; charset=utf-8"
        request.Accept = "text/xml, application/xml, */*"
        ' The connection is closed after the request. Both the request timeout and the stream
        ' read/write timeout are 120 s, matching the HttpClient timeout.
        request.KeepAlive = False
        request.ProtocolVersion = HttpVersion.Version11
        request.Timeout = 120000
        request.ReadWriteTimeout = 120000
        request.ClientCertificates.Add(cert)
        request.ContentLength = bytes.Length

        Using stream = request.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
        End Using

        Dim response As HttpWebResponse = Nothing
        ' HttpWebRequest throws WebException for error status codes; the reply inside it is kept
        ' so a SOAP fault body returned with 500 can still be read. Only failures with no reply at
        ' all are rethrown.
        Try
            response = DirectCast(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException
            response = TryCast(ex.Response, HttpWebResponse)
            If response Is Nothing Then Throw
        End Try

        Using response
            Dim body As String
            Using reader = New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                body = reader.ReadToEnd()
            End Using

            ' Example: a fault returned with 500 yields (500, description, fault XML, False).
            Dim code = CInt(response.StatusCode)
            Return (code, response.StatusDescription, body, code >= 200 AndAlso code <= 299)
        End Using
    End Function

    ''' <summary>
    ''' Wraps a value in double quotes for the helper command line after removing any embedded
    ''' quotes. Example: C:\a "b"\x becomes "C:\a b\x". A Nothing value throws.
    ''' </summary>
    Private Function QuoteArg(value As String) As String
        Return """" & value.Replace("""", "") & """"
    End Function

    ''' <summary>
    ''' Resolution order: the VERIFACTU_SENDER_EXE variable when set, then a preferred variant in
    ''' the application folder if it exists, then the default helper name in the same folder. The
    ''' caller checks that the result exists.
    ''' </summary>
    Private Function ResolveExternalSenderExe() As String
        Dim forced = Environment.GetEnvironmentVariable("VERIFACTU_SENDER_EXE")
        If Not String.IsNullOrWhiteSpace(forced) Then Return forced.Trim()

        Dim p2v = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AeatHttpSender.P2V.exe")
        If File.Exists(p2v) Then Return p2v

        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AeatHttpSender.exe")
    End Function

    ''' <summary>
    ''' Last transport: runs an external helper process that reads the request from a temp file and
    ''' writes the reply to another. It reports the HTTP outcome on stdout as STATUS= and REASON=
    ''' lines, and the result has the same tuple shape as SendSoapWithHttpWebRequest.
    ''' </summary>
    Private Function SendSoapWithExternalHelper(url As String, payload As String, alta As RegistroFacturacionNuevaAlta, attempt As Integer) As (Integer, String, String, Boolean)
        Dim exePath = ResolveExternalSenderExe()
        If Not File.Exists(exePath) Then
            Throw New FileNotFoundException("No existe el helper externo AEAT.", exePath)
        End If

        ' Helper files from every attempt share one folder under the user's temp path, and this
        ' method does not delete them.
        Dim baseDir = Path.Combine(Path.GetTempPath(), "Print2Veri", "aeat-sender")
        Directory.CreateDirectory(baseDir)

        ' A fresh GUID per call keeps the request, response and log files of repeated attempts
        ' from overwriting each other.
        Dim stamp = Guid.NewGuid().ToString("N")
        Dim requestFile = Path.Combine(baseDir, stamp & "_request.xml")
        Dim responseFile = Path.Combine(baseDir, stamp & "_response.xml")
        Dim stdoutFile = Path.Combine(baseDir, stamp & "_stdout.txt")
        Dim stderrFile = Path.Combine(baseDir, stamp & "_stderr.txt")

        ' Written without a byte order mark, so the file starts directly with the XML text.
        File.WriteAllText(requestFile, payload, New UTF8Encoding(False))

        Dim cryptDb = Environment.GetEnvironmentVariable("VERIFACTU_CRYPT_DB")
        ' The issuer tax ID is the second item of utils.SIFData() and is passed as --cif.
        ' EnviarSoapAsync passes the same value to the certificate loader.
        Dim emisorNif = utils.SIFData().Item2

        Dim psi As New ProcessStartInfo()
        psi.FileName = exePath
        psi.WorkingDirectory = Path.GetDirectoryName(exePath)
        psi.UseShellExecute = False
        psi.CreateNoWindow = True
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        psi.Arguments =
            "--url " & QuoteArg(url) &
            " --request " & QuoteArg(requestFile) &
            " --response " & QuoteArg(responseFile) &
            " --cif " & QuoteArg(emisorNif)

        ' --crypt-db is added only when VERIFACTU_CRYPT_DB is set, the same variable
        ' EnviarSoapAsync uses as the certificate source.
        If Not String.IsNullOrWhiteSpace(cryptDb) Then
            psi.Arguments &= " --crypt-db " & QuoteArg(cryptDb)
        End If

        Using p = Process.Start(psi)
            ' Both streams are read to their end before WaitForExit, stderr alongside stdout so
            ' that neither pipe fills. The 120 s wait below therefore only starts after the
            ' helper has closed its output.
            Dim stderrTask = p.StandardError.ReadToEndAsync()
            Dim stdout = p.StandardOutput.ReadToEnd()
            Dim stderr = stderrTask.Result
            ' Both logs are written before the exit code is checked, so a failed run still leaves
            ' its output beside the request file.
            File.WriteAllText(stdoutFile, stdout, New UTF8Encoding(False))
            File.WriteAllText(stderrFile, stderr, New UTF8Encoding(False))

            ' A process still running 120 s after closing its output is killed. A failure to kill
            ' is ignored, and the timeout is reported either way.
            If Not p.WaitForExit(120000) Then
                Try
                    p.Kill()
                Catch
                End Try
                Throw New TimeoutException("Timeout ejecutando AeatHttpSender.exe.")
            End If

            ' A non-zero exit code aborts this transport, with both captured streams in the
            ' message. EnviarSoapAsync then returns code 8888.
            If p.ExitCode <> 0 Then
                Throw New InvalidOperationException("AeatHttpSender.exe rc=" & p.ExitCode & " stdout=" & stdout & " stderr=" & stderr)
            End If

            ' Status stays 0 unless a STATUS= line parses, and reason defaults to OK; when several
            ' lines match, the last one wins. Example: stdout "STATUS=403", "REASON=Forbidden"
            ' gives (403, "Forbidden", body, False).
            Dim status = 0
            Dim reason = "OK"
            For Each line In stdout.Split(New Char() {ChrW(13), ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
                If line.StartsWith("STATUS=", StringComparison.OrdinalIgnoreCase) Then
                    Integer.TryParse(line.Substring("STATUS=".Length).Trim(), status)
                ElseIf line.StartsWith("REASON=", StringComparison.OrdinalIgnoreCase) Then
                    reason = line.Substring("REASON=".Length).Trim()
                End If
            Next

            ' A missing, unparsable, zero or negative STATUS counts as a helper failure rather
            ' than an HTTP result.
            If status <= 0 Then
                Throw New InvalidOperationException("AeatHttpSender.exe no devolvió STATUS. stdout=" & stdout)
            End If

            If Not File.Exists(responseFile) Then
                Throw New FileNotFoundException("AeatHttpSender.exe no creó respuesta.", responseFile)
            End If

            ' The response file is read as UTF-8 whatever encoding the reply declared.
            Dim body = File.ReadAllText(responseFile, Encoding.UTF8)
            Return (status, reason, body, status >= 200 AndAlso status <= 299)
        End Using
    End Function

    ''' <summary>
    ''' Builds the SQLite connection string for a fixed local database file on the first call and
    ''' returns the cached copy afterwards. Version=3 and Foreign Keys=True apply to every
    ''' connection opened with it.
    ''' </summary>
    Public Function ConnStr() As String
        If _connStrCached IsNot Nothing Then
            Return _connStrCached
        End If

        ' Ajusta la ruta si tu BBDD de verifactu está en otra carpeta
        Dim path As String = "C:\Work\Db\verifactu_local.sqlite"

        _connStrCached = $"Data Source={path};Version=3;Foreign Keys=True;"
        Return _connStrCached
    End Function

    ''' <summary>
    ''' Decrypts a base64 blob into PFX bytes. Bytes 0–15 are the salt, 16–31 the IV, and the rest
    ''' AES-CBC ciphertext with PKCS7 padding. The 32-byte key comes from PBKDF2 with SHA-256 and
    ''' 100000 iterations over the UTF-8 password. A blob shorter than 32 bytes throws at AsSpan,
    ''' and a wrong password normally fails during padding removal.
    ''' </summary>
    Private Function RawToPfx(rawBase64 As String, rawPassword As String) As Byte()
        Dim buf = Convert.FromBase64String(rawBase64.Trim())
        Dim salt = buf.AsSpan(0, 16).ToArray()
        Dim iv = buf.AsSpan(16, 16).ToArray()
        Dim cipher = buf.AsSpan(32).ToArray()

        Dim pwdBytes = Encoding.UTF8.GetBytes(rawPassword)
        Dim key As Byte() = New Rfc2898DeriveBytes(pwdBytes, salt, 100000, HashAlgorithmName.SHA256).GetBytes(32)

        Using aesAlg = Aes.Create()
            aesAlg.Key = key
            aesAlg.IV = iv
            aesAlg.Mode = CipherMode.CBC
            aesAlg.Padding = PaddingMode.PKCS7
            Using d = aesAlg.CreateDecryptor()
                Return d.TransformFinalBlock(cipher, 0, cipher.Length) ' retorna PFX
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Makes a string usable as a file name: characters invalid in file names are dropped and
    ''' whitespace becomes an underscore. Example: "A/B 01" gives "AB_01"; Nothing gives an empty
    ''' string.
    ''' </summary>
    Private Function SafeFile(s As String) As String
        If s Is Nothing Then Return ""
        Dim invalid = IO.Path.GetInvalidFileNameChars()
        Dim sb As New Text.StringBuilder(s.Length)
        For Each ch As Char In s
            If Array.IndexOf(invalid, ch) = -1 Then
                sb.Append(If(Char.IsWhiteSpace(ch), "_"c, ch))
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Returns the path unchanged when no file exists there. Otherwise it inserts _2, _3, … before
    ''' the extension until a free name is found. Example: if 01_request.xml and 01_request_2.xml
    ''' exist, it returns 01_request_3.xml.
    ''' </summary>
    Private Function MakeUnique(firstPath As String) As String
        If Not IO.File.Exists(firstPath) Then Return firstPath
        Dim dir = IO.Path.GetDirectoryName(firstPath)
        Dim baseName = IO.Path.GetFileNameWithoutExtension(firstPath)
        Dim ext = IO.Path.GetExtension(firstPath)
        Dim i = 2
        Dim candidate As String
        Do
            candidate = IO.Path.Combine(dir, $"{baseName}_{i}{ext}")
            i += 1
        Loop While IO.File.Exists(candidate)
        Return candidate
    End Function

    ''' <summary>
    ''' Sets a public, writable instance property named TipoDocumento on the record itself to "05",
    ''' when such a property exists. True means the model was changed, so the retry path skips the
    ''' XML patch; any reflection error yields False.
    ''' </summary>
    Private Function TrySetTipoDocumento05ByReflection(alta As Listener2v.RegistroFacturacionNuevaAlta) As Boolean
        Try
            Dim p = alta.GetType().GetProperty("TipoDocumento",
                            Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
            If p IsNot Nothing AndAlso p.CanWrite Then
                p.SetValue(alta, "05", Nothing)   ' ← "05" = pasaporte/otro sin NIF
                Return True
            End If
        Catch
            ' ignoramos, haremos fallback por XML
        End Try
        Return False
    End Function

    ''' <summary>
    ''' XML counterpart of the same change: sets the first TipoDocumento element anywhere in the
    ''' document to "05". With no such element, or with unparsable input, the original string is
    ''' returned as it was.
    ''' </summary>
    Private Function PatchTipoDocumento05(xml As String) As String
        Try
            Dim doc As New Xml.XmlDocument()
            doc.LoadXml(xml)
            Dim n = doc.SelectSingleNode("//*[local-name()='TipoDocumento']")
            If n IsNot Nothing Then
                n.InnerText = "05"
                Return doc.OuterXml
            End If
        Catch
        End Try
        Return xml
    End Function

    ' === Quitar o neutralizar <FacturaSimplificadaArt7273> del XML de alta ===
    Private Function RemoveOrNeutralizeFacturaSimplificada(xml As String,
                                                       Optional setNIfMissing As Boolean = False) As String
        ' Removes every FacturaSimplificadaArt7273 element. With setNIfMissing, when none is found
        ' afterwards, it appends one with value N as the last child of the first RegistroAlta,
        ' using that element's namespace and its prefix (sum1 when it has none). Any exception
        ' returns the input unchanged.
        Try
            Dim doc As New Xml.XmlDocument()
            doc.LoadXml(xml)

            ' XPath robusto aunque el prefijo 'sum1:' varíe
            Dim nodes = doc.SelectNodes("//*[local-name()='FacturaSimplificadaArt7273']")
            If nodes IsNot Nothing Then
                For Each n As Xml.XmlNode In nodes
                    ' Simplemente eliminarlo sin condiciones
                    n.ParentNode.RemoveChild(n)
                Next
            End If

            ' (Opcional) Si quisieras añadir uno de apoyo cuando falte:
            If setNIfMissing Then
                If doc.SelectSingleNode("//*[local-name()='FacturaSimplificadaArt7273']") Is Nothing Then
                    ' Ubicamos el RegistroAlta para añadir el nodo al final
                    Dim reg = TryCast(doc.SelectSingleNode("//*[local-name()='RegistroAlta']"), Xml.XmlElement)
                    If reg IsNot Nothing Then
                        Dim pfx As String = If(String.IsNullOrEmpty(reg.Prefix), "sum1", reg.Prefix)   ' en tu XML el prefijo es sum1
                        Dim ns As String = reg.NamespaceURI                                         ' namespace de RegistroAlta

                        Dim ffs = doc.CreateElement(pfx, "FacturaSimplificadaArt7273", ns)
                        ffs.InnerText = "N"
                        reg.AppendChild(ffs)
                    End If
                End If
            End If

            Return doc.OuterXml
        Catch
            Return xml
        End Try
    End Function
    ''' <summary>
    ''' Makes FacturaSimplificadaArt7273 agree with the invoice type. For F2 the first such element
    ''' is removed. For F1 a value of S is removed, and set to N instead only when it has no parent
    ''' or removal throws; other values are kept. Any other type leaves the element alone, and both
    ''' type comparisons ignore case.
    ''' </summary>
    Private Function PatchFacturaSimplificadaArt7273(xml As String, Optional tipoFactura As String = Nothing) As String
        Try
            Dim doc As New Xml.XmlDocument()
            doc.LoadXml(xml)

            ' Obtener tipo de factura si no se ha pasado por parámetro
            If String.IsNullOrEmpty(tipoFactura) Then
                ' When no type is passed, the first TipoFactura element in the XML decides.
                ' Without one the type is empty and no rule applies.
                Dim t = doc.SelectSingleNode("//*[local-name()='TipoFactura']")?.InnerText
                tipoFactura = If(t, String.Empty)
            End If

            Dim n = doc.SelectSingleNode("//*[local-name()='FacturaSimplificadaArt7273']")

            If String.Equals(tipoFactura, "F2", StringComparison.OrdinalIgnoreCase) Then
                ' En F2 el nodo está PROHIBIDO → eliminarlo si existe
                If n IsNot Nothing AndAlso n.ParentNode IsNot Nothing Then
                    n.ParentNode.RemoveChild(n)
                End If

            ElseIf String.Equals(tipoFactura, "F1", StringComparison.OrdinalIgnoreCase) Then
                ' En F1 solo se permite N; si viene "S", cámbialo a "N" o elimínalo
                If n IsNot Nothing Then
                    Dim v = If(n.InnerText, String.Empty).Trim()
                    If String.Equals(v, "S", StringComparison.OrdinalIgnoreCase) Then
                        ' Si el XSD no deja poner 0 → mejor eliminar; si lo permite, sustituye por "N".
                        ' Aquí lo eliminamos de forma segura:
                        Try
                            If n.ParentNode IsNot Nothing Then
                                n.ParentNode.RemoveChild(n)
                            Else
                                n.InnerText = "N"
                            End If
                        Catch
                            n.InnerText = "N"
                        End Try
                    End If
                End If
            End If

            Return doc.OuterXml
        Catch
            Return xml
        End Try
    End Function

    ' Convierte, in-place, "sum1:NIF" -> "sum1:IDOtro" con sub-nodos según IDDestinatario.
    Private Function ConvertDestinatariosNifToIDOtro(xml As String, codPais As String, idType As String) As String
        ' For each IDDestinatario that has a NIF child, moves that value into IDOtro/ID and sets
        ' IDOtro/CodigoPais and IDOtro/IDType, reusing existing children or appending new ones.
        ' New elements take the IDDestinatario namespace and prefix (sum1 when it has none).
        ' Example: NIF X1 with ("ES","05") becomes IDOtro holding CodigoPais ES, IDType 05 and ID
        ' X1. Parse errors return the input.
        Try
            Dim doc As New XmlDocument()
            doc.LoadXml(xml)

            ' Busca todos los IDDestinatario (namespace-agnostic)
            Dim idDest = doc.SelectNodes("//*[local-name()='IDDestinatario']")
            If idDest Is Nothing Then Return xml

            For Each node As XmlNode In idDest
                Dim idNode = TryCast(node, XmlElement)
                If idNode Is Nothing Then Continue For

                ' Lee y elimina el NIF existente (si lo hubiera)
                Dim nifNode = idNode.SelectSingleNode("./*[local-name()='NIF']")
                If nifNode Is Nothing Then Continue For
                Dim nifVal = If(nifNode.InnerText, String.Empty).Trim()

                ' The NIF is removed before IDOtro is filled, so the two never coexist under one
                ' IDDestinatario.
                If nifNode.ParentNode IsNot Nothing Then nifNode.ParentNode.RemoveChild(nifNode)

                ' Alinea el namespace/prefijo con el del nodo IDDestinatario
                Dim ns = idNode.NamespaceURI
                Dim pfx = If(String.IsNullOrEmpty(idNode.Prefix), "sum1", idNode.Prefix)

                ' Crea/obtiene IDOtro
                Dim idOtro = TryCast(idNode.SelectSingleNode("./*[local-name()='IDOtro']"), XmlElement)
                If idOtro Is Nothing Then
                    idOtro = doc.CreateElement(pfx, "IDOtro", ns)
                    idNode.AppendChild(idOtro)
                End If

                ' CodigoPais
                Dim cp = TryCast(idOtro.SelectSingleNode("./*[local-name()='CodigoPais']"), XmlElement)
                If cp Is Nothing Then
                    cp = doc.CreateElement(pfx, "CodigoPais", ns)
                    idOtro.AppendChild(cp)
                End If
                ' Values are overwritten even when the child already existed, so running the
                ' conversion twice gives the same result.
                cp.InnerText = codPais

                ' IDType
                Dim it = TryCast(idOtro.SelectSingleNode("./*[local-name()='IDType']"), XmlElement)
                If it Is Nothing Then
                    it = doc.CreateElement(pfx, "IDType", ns)
                    idOtro.AppendChild(it)
                End If
                it.InnerText = idType

                ' ID (el valor del antiguo NIF)
                Dim idv = TryCast(idOtro.SelectSingleNode("./*[local-name()='ID']"), XmlElement)
                If idv Is Nothing Then
                    idv = doc.CreateElement(pfx, "ID", ns)
                    idOtro.AppendChild(idv)
                End If
                idv.InnerText = nifVal
            Next

            Return doc.OuterXml
        Catch
            Return xml
        End Try
    End Function

    ''' <summary>
    ''' Writes one attempt file under My Documents\Verifactu Attempts\&lt;today
    ''' yyyyMMdd&gt;\&lt;issuer&gt;_&lt;series&gt;_&lt;issue date yyyyMMdd&gt;. Errors are only
    ''' logged, so a failed save never interrupts sending.
    ''' </summary>
    Private Sub SaveAttemptXml(content As String,
                           alta As Listener2v.RegistroFacturacionNuevaAlta,
                           attempt As Integer,
                           phase As String,
                           Optional code As String = Nothing)
        Try
            Dim baseDir = IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments),
            "Verifactu Attempts",
            DateTime.Today.ToString("yyyyMMdd"),
            $"{SafeFile(alta.IDEmisorFactura)}_{SafeFile(alta.NumSerieFactura)}_{alta.FechaExpedicionFactura:yyyyMMdd}")
            IO.Directory.CreateDirectory(baseDir)

            Dim csPart = If(String.IsNullOrWhiteSpace(code), "", $"_{code}")
            ' Example: attempt 2, phase response, code 1108 gives 02_response_1108.xml; without a
            ' code it gives 02_response.xml. The zero-padded attempt number makes the files sort
            ' in send order.
            Dim fileName = $"{attempt:00}_{phase}{csPart}.xml"
            ' A later run on the same day for the same invoice reuses this folder. MakeUnique
            ' keeps the earlier files by giving the new one a suffix.
            Dim fullPath = MakeUnique(IO.Path.Combine(baseDir, fileName))

            Dim utf8NoBom As New Text.UTF8Encoding(False)   ' ← evita BOM/FEFF
            IO.File.WriteAllText(fullPath, content, utf8NoBom)

            Console.WriteLine($"📝 Guardado {phase} intento #{attempt}: {fullPath}")
        Catch ex As Exception
            Console.WriteLine($"⚠ No se pudo guardar {phase} intento #{attempt}: {ex.Message}")
        End Try
    End Sub


    ' Fuerza modo F2 (sin destinatario). Crea/ajusta TipoFactura=F2, elimina Destinatarios
    ' y añade/ajusta FacturaSinIdentifDestinatarioArt61d=S justo tras DescripcionOperacion.
    Private Function ForceSimplificadaSinDestinatario(xml As String) As String
        ' Everything except the Destinatarios removal works inside the first RegistroAlta. New
        ' elements take its namespace and prefix (sum1 when it has none). Each later step anchors
        ' on the element placed by an earlier one. Without RegistroAlta, or on any error, the
        ' input is returned unchanged.
        Try
            Dim doc As New XmlDocument()
            doc.LoadXml(xml)

            ' <sum1:RegistroAlta>
            Dim reg As XmlElement = TryCast(doc.SelectSingleNode("//*[local-name()='RegistroAlta']"), XmlElement)
            If reg Is Nothing Then Return xml

            Dim nsRes As String = reg.NamespaceURI
            Dim pfxRes As String = If(String.IsNullOrEmpty(reg.Prefix), "sum1", reg.Prefix)

            ' 1) Elimina cualquier <Destinatarios> (en F2 prohibido)
            Dim dest = doc.SelectNodes("//*[local-name()='Destinatarios']")
            If dest IsNot Nothing Then
                For Each n As XmlNode In dest
                    If n.ParentNode IsNot Nothing Then n.ParentNode.RemoveChild(n)
                Next
            End If

            ' 2) Asegura <TipoFactura>F2</TipoFactura> (en la posición que venga del composer)
            Dim tipoFactura As XmlElement = TryCast(reg.SelectSingleNode("./*[local-name()='TipoFactura']"), XmlElement)
            If tipoFactura Is Nothing Then
                tipoFactura = doc.CreateElement(pfxRes, "TipoFactura", nsRes)
                ' Colócalo tras <Subsanacion> si existe, si no, al principio
                Dim refSub = reg.SelectSingleNode("./*[local-name()='Subsanacion']")
                If refSub IsNot Nothing Then
                    reg.InsertAfter(tipoFactura, refSub)
                Else
                    reg.InsertBefore(tipoFactura, reg.FirstChild)
                End If
            End If
            tipoFactura.InnerText = "F2"

            ' 3) DescripcionOperacion debe ir tras TipoFactura en el XSD: si existe y está mal colocada → reubica
            Dim desc As XmlElement = TryCast(reg.SelectSingleNode("./*[local-name()='DescripcionOperacion']"), XmlElement)
            If desc IsNot Nothing Then
                ' DescripcionOperacion is moved when it is the first child or does not directly
                ' follow TipoFactura; one already in place stays where it is.
                If desc.PreviousSibling Is Nothing OrElse Not Object.ReferenceEquals(desc.PreviousSibling, tipoFactura) Then
                    reg.RemoveChild(desc)
                    reg.InsertAfter(desc, tipoFactura)
                End If
            End If

            ' 4) Elimina FacturaSimplificadaArt7273 (puede provocar conflictos con F2 según tu helper)
            Dim ffs = reg.SelectSingleNode("./*[local-name()='FacturaSimplificadaArt7273']")
            If ffs IsNot Nothing AndAlso ffs.ParentNode IsNot Nothing Then
                ffs.ParentNode.RemoveChild(ffs)
            End If

            ' 5) Asegura FacturaSinIdentifDestinatarioArt61d='S' tras DescripcionOperacion (o tras TipoFactura)
            Dim sinIdent As XmlElement = TryCast(reg.SelectSingleNode("./*[local-name()='FacturaSinIdentifDestinatarioArt61d']"), XmlElement)
            ' An existing element keeps its position and only gets its value set. A new one goes
            ' after DescripcionOperacion, or after TipoFactura when there is no description.
            If sinIdent Is Nothing Then
                sinIdent = doc.CreateElement(pfxRes, "FacturaSinIdentifDestinatarioArt61d", nsRes)
                If desc IsNot Nothing Then
                    reg.InsertAfter(sinIdent, desc)
                Else
                    reg.InsertAfter(sinIdent, tipoFactura)
                End If
            End If
            sinIdent.InnerText = "S"

            Return doc.OuterXml
        Catch
            Return xml
        End Try
    End Function

    ''' <summary>
    ''' Model-side counterpart of the XML conversion. For each recipient with a non-blank NIF, the
    ''' value moves to IDOtro, NIF becomes an empty string, and the given country and document type
    ''' are set. Nothing entries and recipients with a blank NIF are left as they are.
    ''' </summary>
    Private Sub ConvertDestinatariosNifToIDOtroModel(alta As Listener2v.RegistroFacturacionNuevaAlta,
                                                 codPais As String,
                                                 idType As String)
        If alta Is Nothing OrElse alta.Destinatarios Is Nothing Then Return
        For Each d In alta.Destinatarios
            If d IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(d.NIF) Then
                d.IDOtro = d.NIF
                d.NIF = String.Empty
                d.CodigoPais = codPais
                d.TipoDocumento = idType
            End If
        Next
    End Sub
    ''' <summary>
    ''' Clears the recipient list and sets TipoFactura to F2 on the model, so the next composed XML
    ''' already has no recipient. For the same rejection codes, ForceSimplificadaSinDestinatario
    ''' still patches the XML afterwards.
    ''' </summary>
    Private Sub ForceSimplificadaSinDestinatarioModel(alta As Listener2v.RegistroFacturacionNuevaAlta)
        If alta Is Nothing Then Return
        If alta.Destinatarios IsNot Nothing Then alta.Destinatarios.Clear()
        alta.TipoFactura = "F2"
        ' Si tu modelo permite, puedes añadir más ajustes aquí (importes simplificados, etc.).
    End Sub

    ''' <summary>
    ''' Sends one record and returns (code, description). The code is 0000 with "none" when
    ''' EstadoRegistro is Correcto; the AEAT error code padded to four digits; the HTTP status as
    ''' four digits for non-SOAP HTTP errors; 8403 for an HTML reply; or 8888 for transport failure,
    ''' a SOAP fault without a code, or no code at all. xmlBody is sent as given on the first
    ''' attempt, and later attempts are recomposed from the edited alta.
    ''' </summary>
    Private Async Function EnviarSoapAsync(xmlBody As String,
                                       alta As Listener2v.RegistroFacturacionNuevaAlta,
                                       Optional maxRetries As Integer = 3) As Task(Of (String, String))
        ' The certificate is loaded only while _cert is Nothing. A failure is logged and rethrown,
        ' so RunAsync stores this invoice with code 8888.
        If _cert Is Nothing Then
            Try
                Dim cryptDb = Environment.GetEnvironmentVariable("VERIFACTU_CRYPT_DB")
                Dim emisorNif = utils.SIFData().Item2
                ' 1) Carga el certificado de la BBDD
                _cert = CertLoader.LoadClientCertificateFromCryptDb(emisorNif, cryptDb)
                If _cert Is Nothing Then
                    Throw New InvalidOperationException($"No se ha podido cargar NINGÚN certificado para el emisor '{emisorNif}' desde crypt.sqlite.")
                End If

                ' 2) Debe tener clave privada
                If Not _cert.HasPrivateKey Then
                    DumpCertificateInfo(_cert)
                    Throw New InvalidOperationException("El certificado cargado desde crypt.sqlite no contiene clave privada (HasPrivateKey = False). Revisa cómo se está guardando en crypt.sqlite: debe incluir la clave privada.")
                End If

                Console.WriteLine("✔ Certificado cargado desde crypt.sqlite.")
                DumpCertificateInfo(_cert)

            Catch ex As Exception
                Console.WriteLine("✖ ERROR cargando certificado desde crypt.sqlite: " & ex.Message)
                Throw
            End Try
        End If

        ' Forzar TLS 1.2 y TLS 1.3 en el handler (si el SO lo soporta)
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12 Or Net.SecurityProtocolType.Tls13

        ' Each call builds its own handler and HttpClient, with the certificate attached manually
        ' and TLS limited to 1.2 and 1.3, as in the process-wide ServicePointManager setting
        ' above.
        Dim handler = New HttpClientHandler With {
            .SslProtocols = System.Security.Authentication.SslProtocols.Tls12 Or System.Security.Authentication.SslProtocols.Tls13,
            .ClientCertificateOptions = ClientCertificateOption.Manual
        }
        handler.ClientCertificates.Add(_cert)

        ' The endpoint is resolved once per call, so every attempt for one record goes to the same
        ' URL.
        Dim url As String = GetVerifactuSoapUrl()
        Console.WriteLine("[SOAP] URL: " & url)

        Dim payload As String
        ' A blank body makes this method compose the first payload itself from alta.
        If String.IsNullOrWhiteSpace(xmlBody) Then
            payload = VeriFactuComposerAlta10.BuildDocumentoAlta(alta).OuterXml
        Else
            payload = xmlBody
        End If

        ' current holds the payload for the next attempt and lastSent the one just sent; comparing
        ' them stops the loop when a retry would send identical XML.
        Dim current As String = payload
        Dim lastSent As String = Nothing

        Using client = New HttpClient(handler) With {.Timeout = TimeSpan.FromSeconds(120)}

            Dim codigoFinal As String = Nothing
            Dim descFinal As String = Nothing

            ' Flags
            Dim retrySamePayload As Boolean = False

            ' Each pass sends current once. The loop ends on Correcto, on a code outside the retry
            ' list, or when attempts run out. The method returns directly on transport failure,
            ' HTTP errors, HTML replies, and SOAP faults other than a retried 20009.
            For attempt As Integer = 1 To maxRetries

                ' Without retrySamePayload, identical XML is not sent twice; the 20009 branch is
                ' the only place that sets the flag.
                If attempt > 1 AndAlso current = lastSent AndAlso Not retrySamePayload Then
                    Exit For
                End If
                ' Reset right away so the flag covers exactly one resend.
                retrySamePayload = False
                lastSent = current

                Console.WriteLine($"[SOAP] INTENTO #{attempt}")
                SaveAttemptXml(current, alta, attempt, phase:="request")

                ' Stays -1 unless the business response carries a numeric error code, and -1 falls
                ' in none of the retry ranges.
                Dim codigoReintento As Integer = -1

                ' ENVÍO SOAP
                Using req = New HttpRequestMessage(HttpMethod.Post, url)
                    req.Content = New StringContent(current, Encoding.UTF8, "text/xml")

                    Dim respBody As String, statusCode As Integer, reason As String, success As Boolean
                    ' Transport chain: HttpClient first. On HttpRequestException or
                    ' TaskCanceledException (which covers the 120 s timeout), the HttpWebRequest
                    ' path runs; if that throws too, the external helper runs. Other exception
                    ' types from SendAsync are not caught here and propagate to RunAsync.
                    Try
                        Dim resp = Await client.SendAsync(req).ConfigureAwait(False)
                        respBody = Await resp.Content.ReadAsStringAsync().ConfigureAwait(False)
                        statusCode = CInt(resp.StatusCode)
                        reason = resp.ReasonPhrase
                        success = resp.IsSuccessStatusCode
                    Catch ex As HttpRequestException
                        Console.WriteLine("[SOAP] HttpClient falló; probando fallback HttpWebRequest.")
                        Try
                            Dim httpResult = SendSoapWithHttpWebRequest(url, current, _cert)
                            respBody = httpResult.Item3
                            statusCode = httpResult.Item1
                            reason = httpResult.Item2
                            success = httpResult.Item4
                        Catch fallbackEx As Exception
                            Console.WriteLine("[SOAP] Fallback HttpWebRequest falló; probando helper externo.")
                            Try
                                Dim helperResult = SendSoapWithExternalHelper(url, current, alta, attempt)
                                respBody = helperResult.Item3
                                statusCode = helperResult.Item1
                                reason = helperResult.Item2
                                success = helperResult.Item4
                            Catch externalEx As Exception
                                ' Only when all three transports fail is the joined detail, e.g.
                                ' "HttpRequestException: … | Fallback: WebException: … | External:
                                ' FileNotFoundException: …", saved as a transport-error file and
                                ' returned as 8888.
                                Dim errorDetail = BuildExceptionDetail(ex) &
                                              " | Fallback: " & BuildExceptionDetail(fallbackEx) &
                                              " | External: " & BuildExceptionDetail(externalEx)
                                SaveAttemptXml(errorDetail, alta, attempt, "transport-error")
                                Return ("8888", errorDetail)
                            End Try
                        End Try
                    Catch ex As TaskCanceledException
                        ' Same chain as for HttpRequestException; only the console message
                        ' differs.
                        Console.WriteLine("[SOAP] HttpClient timeout/cancel; probando fallback HttpWebRequest.")
                        Try
                            Dim httpResult = SendSoapWithHttpWebRequest(url, current, _cert)
                            respBody = httpResult.Item3
                            statusCode = httpResult.Item1
                            reason = httpResult.Item2
                            success = httpResult.Item4
                        Catch fallbackEx As Exception
                            Console.WriteLine("[SOAP] Fallback HttpWebRequest falló; probando helper externo.")
                            Try
                                Dim helperResult = SendSoapWithExternalHelper(url, current, alta, attempt)
                                respBody = helperResult.Item3
                                statusCode = helperResult.Item1
                                reason = helperResult.Item2
                                success = helperResult.Item4
                            Catch externalEx As Exception
                                Dim errorDetail = BuildExceptionDetail(ex) &
                                              " | Fallback: " & BuildExceptionDetail(fallbackEx) &
                                              " | External: " & BuildExceptionDetail(externalEx)
                                SaveAttemptXml(errorDetail, alta, attempt, "transport-error")
                                Return ("8888", errorDetail)
                            End Try
                        End Try
                    End Try

                    ' The raw body is saved before any interpretation, so the file exists even
                    ' when parsing it fails below.
                    SaveAttemptXml(respBody, alta, attempt, phase:="response")

                    ' ERRORES HTTP o HTML de AEAT

                    ' A SOAP fault comes with HTTP 500 and is read below like any other fault.
                    If Not success AndAlso Not (statusCode = 500 AndAlso respBody.Contains("Fault>")) Then
                        ' Preparamos el cuerpo para devolverlo (y así verlo en la web)
                        Dim html = respBody
                        ' Example: a 403 with a long HTML page yields code 0403. The message holds
                        ' "HTTP 403 <reason>. ", the identification hint, and the first 400
                        ' characters of the body with CR and LF replaced by spaces.
                        If html.Length > 400 Then html = html.Substring(0, 400)
                        html = html.Replace(ChrW(13), " "c).Replace(ChrW(10), " "c)

                        Dim msg As New StringBuilder()
                        msg.AppendFormat("HTTP {0} {1}. ", statusCode, reason)

                        ' Si es el típico error de identificación (403) o contiene ese texto en HTML,
                        ' lo marcamos claramente para que aparezca en client-response-text.
                        If statusCode = 403 OrElse
                       html.IndexOf("Error de identificaci", StringComparison.OrdinalIgnoreCase) >= 0 Then
                            msg.Append("La AEAT indica un problema de identificación: no se detecta certificado electrónico o no se ha seleccionado correctamente. ")
                        End If

                        msg.Append("Contenido devuelto (inicio): ").Append(html)

                        ' Devolvemos un código de error con 4 dígitos y el mensaje completo.
                        ' No llamamos al almacén de errores porque en estos 403 no vamos a reintentar.
                        Return (statusCode.ToString("0000"), msg.ToString())
                    End If


                    ' AEAT puede devolver un SOAP Fault o un XML de negocio.
                    Dim bodyTrim As String = respBody.TrimStart()
                    ' An HTML page gets here only with a 2xx status, or with a 500 whose body
                    ' contains "Fault>", because other non-success codes returned above. It maps
                    ' to 8403.
                    If bodyTrim.StartsWith("<!DOCTYPE html", StringComparison.OrdinalIgnoreCase) OrElse
                       bodyTrim.StartsWith("<html", StringComparison.OrdinalIgnoreCase) Then
                        ' Error ST2: HTML en lugar de SOAP
                        Return ("8403", "La AEAT ha devuelto una página HTML en lugar del XML de respuesta SOAP. Esto suele indicar un error de identificación o de certificado (por ejemplo, error 403 en navegador).")
                    End If

                    ' Caso de SOAP o XML de negocio
                    Dim doc As New XmlDocument() : doc.LoadXml(respBody)

                    ' faultstring is looked up under any element named Fault, so a fault in a 500
                    ' reply and one in a 200 reply are read the same way. A body that is not XML
                    ' makes LoadXml throw; that exception leaves this method, and RunAsync stores
                    ' it as 8888.
                    Dim faultString = doc.SelectSingleNode("//*[local-name()='Fault']/*[local-name()='faultstring']")?.InnerText
                    If Not String.IsNullOrWhiteSpace(faultString) Then
                        ' SOAP Fault (subcaso ST7 cuando contiene Codigo[####])
                        Dim cSoap As String = "8888"
                        Dim dSoap As String = faultString.Trim()

                        ' Extra: intenta mapear "Codigo[####]" a un código ST si está presente
                        Dim token As String = "Codigo["
                        ' Example: faultstring "Codigo[1234] texto". p is the index of "Codigo[",
                        ' start points just after it, end is the next "]", and the code becomes
                        ' "1234". Without a closing bracket after it, cSoap stays 8888.
                        Dim p As Integer = faultString.IndexOf(token, StringComparison.OrdinalIgnoreCase)
                        If p >= 0 Then
                            Dim start As Integer = p + token.Length
                            Dim [end] As Integer = faultString.IndexOf("]", start, StringComparison.OrdinalIgnoreCase)
                            If [end] > start Then
                                Dim codigoInterno = faultString.Substring(start, [end] - start)
                                ' A 20009 code with attempts left waits 1200 ms × attempt (1.2 s
                                ' after attempt 1, 2.4 s after attempt 2) and resends the same
                                ' XML. Continue For skips the retry preparation below, so alta is
                                ' not changed. On the last attempt, 20009 is returned like any
                                ' other fault code.
                                If codigoInterno = "20009" AndAlso attempt < maxRetries Then
                                    Console.WriteLine("[SOAP] AEAT devolvió 20009 interno/transitorio; reintentando el mismo payload.")
                                    SaveAttemptXml(respBody, alta, attempt, phase:="response", code:=codigoInterno.PadLeft(4, "0"c))
                                    Await Task.Delay(1200 * attempt).ConfigureAwait(False)
                                    retrySamePayload = True
                                    Continue For
                                End If
                                cSoap = codigoInterno
                            End If
                        End If

                        ' PadLeft never truncates: "20009" stays five characters and "31" becomes
                        ' "0031". The description is the trimmed faultstring.
                        Return (cSoap.PadLeft(4, "0"c), dSoap)
                    End If

                    ' XML de respuesta de negocio (RespuestaLRFacturasEmitidas o similar)
                    Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(doc.NameTable)
                    ' Business responses are matched by namespace URI, not by prefix, so the three
                    ' lookups below work whatever prefix the reply uses.
                    nsmgr.AddNamespace("tikR", "https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat/tike/cont/ws/RespuestaSuministro.xsd")

                    ' If the reply holds several records, each lookup takes the first matching
                    ' element.
                    Dim estado As String = doc.SelectSingleNode("//tikR:EstadoRegistro", nsmgr)?.InnerText
                    codigoFinal = doc.SelectSingleNode("//tikR:CodigoErrorRegistro", nsmgr)?.InnerText
                    descFinal = doc.SelectSingleNode("//tikR:DescripcionErrorRegistro", nsmgr)?.InnerText


                    ' Correcto ends the loop at once with 0000 and "none", replacing any code read
                    ' above. Any other state falls through to the code checks.
                    If estado IsNot Nothing AndAlso estado.Equals("Correcto", StringComparison.OrdinalIgnoreCase) Then
                        ' Por si el helper devolvió EstadoRegistro=Correcto: sin error
                        codigoFinal = "0000"
                        descFinal = "none"
                        Exit For
                    End If

                    ' A second copy of the response is saved with the code in its name, e.g.
                    ' 01_response_2004.xml beside 01_response.xml.
                    If Not String.IsNullOrEmpty(codigoFinal) Then
                        SaveAttemptXml(respBody, alta, attempt, phase:="response", code:=codigoFinal.PadLeft(4, "0"c))
                    End If

                    ' A missing or non-numeric code leaves -1, which reaches the Else branch and
                    ' ends the loop.
                    If Not Integer.TryParse(codigoFinal, codigoReintento) Then codigoReintento = -1

                    ' Retried codes are 2004, the range 1101–1111, and 3002, 2000, 4109, 4107 and
                    ' 1239; any other code exits with that code as the result. The empty branches
                    ' only select; the edits happen after the request block. On the last attempt
                    ' the preparation is skipped, so a retryable code is returned as it is.
                    If codigoFinal = "2004" Then
                        ' 2004 → se prepara el reintento
                    ElseIf codigoReintento >= 1101 AndAlso codigoReintento <= 1111 Then
                        ' 1101–1111 → se prepara el reintento
                    ElseIf codigoFinal = "3002" OrElse codigoFinal = "2000" OrElse codigoFinal = "4109" OrElse
                           codigoFinal = "4107" OrElse codigoFinal = "1239" Then
                        ' Rechazos estructurales → se prepara el reintento
                    Else
                        ' Otros códigos → no reintentar → salir
                        Exit For
                    End If
                End Using ' END request

                ' PREPARAR REINTENTO (solo si quedan reintentos)
                If attempt < maxRetries Then
                    ' The record is edited first, then the XML is recomposed and patched; these
                    ' flags choose the edits. Example: 1109 sets the NIF conversion, recipient
                    ' removal and the TipoDocumento change; 2000 sets only recipient removal; 2004
                    ' sets none of them, leaving just a new timestamp and hash.
                    Dim esCodigo1101_1111 As Boolean = (codigoReintento >= 1101 AndAlso codigoReintento <= 1111)

                    Dim conversionNIFaIDOtro As Boolean = (codigoReintento = 1108 OrElse codigoReintento = 1109 OrElse codigoReintento = 1110)

                    Dim cambiar_destinatarios_codigo As Boolean =
                    (codigoReintento = 1108 OrElse codigoReintento = 1109 OrElse codigoReintento = 1110 OrElse
                     codigoReintento = 4109 OrElse codigoReintento = 4107 OrElse codigoReintento = 1239 OrElse
                     codigoFinal = "2000")

                    ' Only 3002 resends with Subsanacion N; every other retried code sets S.
                    Dim esRechazoEstructural As Boolean = (codigoFinal = "3002")

                    ' For 1108–1110 the NIF move runs before the recipient list is cleared below,
                    ' so those recipients end up removed as well.
                    If conversionNIFaIDOtro Then
                        ConvertDestinatariosNifToIDOtroModel(alta, "ES", "05")
                    End If

                    If cambiar_destinatarios_codigo Then
                        ForceSimplificadaSinDestinatarioModel(alta)
                    End If

                    ' 1101–1111: intenta fijar TipoDocumento=05 en el modelo
                    Dim patchTipoDoc05done As Boolean = False
                    ' The model change is tried first. The XML patch further down runs only when
                    ' reflection found no writable TipoDocumento property.
                    If esCodigo1101_1111 Then
                        patchTipoDoc05done = TrySetTipoDocumento05ByReflection(alta)  ' tu modelo
                    End If

                    ' Actualiza fecha-hora y huella
                    alta.FechaHoraGenRegistro = utils.GetNetworkTime()    ' si utilizas la hora de red, aquí. Si utilizas hora local, sustituye
                    ' The hash is computed after both the timestamp and Subsanacion are set, so
                    ' GenHuella sees the updated values.
                    alta.Subsanacion = If(esRechazoEstructural, "N", "S")
                    alta.Huella = utils.GenHuella(alta)

                    ' Regenera XML completo desde el modelo
                    current = VeriFactuComposerAlta10.BuildDocumentoAlta(alta).OuterXml

                    ' 1101–1111: sigue poniendo TipoDocumento + quita FacturaSimplificadaArt7273.
                    If esCodigo1101_1111 AndAlso Not patchTipoDoc05done Then
                        ' Patches run on the freshly composed XML in this order: TipoDocumento,
                        ' then the F2 conversion, then FacturaSimplificadaArt7273 driven by the
                        ' model's TipoFactura, which is F2 once the recipients were removed.
                        current = PatchTipoDocumento05(current)
                    End If
                    If cambiar_destinatarios_codigo Then
                        current = ForceSimplificadaSinDestinatario(current)
                    End If

                    ' Aplica patch SIEMPRE para que TipoFactura determine la presencia/valor de FSA7273
                    current = PatchFacturaSimplificadaArt7273(current, alta.TipoFactura)
                End If

            Next attempt ' END attempt loop

            ' Reached after Correcto, a non-retryable code, exhausted attempts, or an unchanged
            ' payload. An empty code becomes 8888 and an empty description "Unknown error".
            ' Example: 2004 on all three attempts returns ("2004", its description).
            Return (If(String.IsNullOrEmpty(codigoFinal), "8888", codigoFinal.PadLeft(4, "0"c)),
                    If(String.IsNullOrWhiteSpace(descFinal), "Unknown error", descFinal.Trim()))
        End Using
    End Function

    ''' <summary>
    ''' Composes the XML of every non-pending record and writes each one to My Documents\Verifactu
    ''' Exports as &lt;issuer&gt;_&lt;series&gt;_&lt;issue date yyyyMMdd&gt;.xml, without a byte
    ''' order mark, suffixing duplicates through MakeUnique. An exception for any record ends the
    ''' whole export and is rethrown to Main.
    ''' </summary>
    Public Async Function ExportAllXmlAsync() As Task
        Try
            Dim exportDir = IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments),
            "Verifactu Exports")
            IO.Directory.CreateDirectory(exportDir)
            Console.WriteLine("Preparando exportación a: " & exportDir)

            ' Trae TODAS las facturas no pendientes
            Dim altas As List(Of Listener2v.RegistroFacturacionNuevaAlta)
            Try
                altas = dbUtils.ConsultasFacturasNoPendientesFull()
            Catch ex As Exception
                Console.WriteLine("✖ ERROR consultando facturas: " & ex.Message)
                Throw
            End Try

            ' Nothing or an empty list is reported and the method returns normally, so /export
            ' exits without error.
            If altas Is Nothing OrElse altas.Count = 0 Then
                Console.WriteLine("No hay facturas que exportar.")
                Return
            End If

            Dim utf8NoBom As New Text.UTF8Encoding(False)
            Dim okCount As Integer = 0

            For Each alta In altas
                Dim xml = VeriFactuComposerAlta10.BuildDocumentoAlta(alta).OuterXml
                Dim baseName = $"{SafeFile(alta.IDEmisorFactura)}_{SafeFile(alta.NumSerieFactura)}_{alta.FechaExpedicionFactura:yyyyMMdd}.xml"
                Dim fullPath = MakeUnique(IO.Path.Combine(exportDir, baseName))
                IO.File.WriteAllText(fullPath, xml, utf8NoBom)
                okCount += 1
                Console.WriteLine($"· Exportado: {IO.Path.GetFileName(fullPath)}")
            Next

            Console.WriteLine($"Export completado: {okCount} fichero(s) en '{exportDir}'")

            ' Abre la carpeta en el explorador (ignoramos si falla en entornos sin shell)
            Try
                ' Opens the folder through the shell. A failure here is ignored because the files
                ' are already written.
                Process.Start(New ProcessStartInfo("explorer.exe", exportDir) With {.UseShellExecute = True})
            Catch
            End Try
        Catch ex As Exception
            Console.WriteLine("✖ ERROR general en ExportAllXmlAsync: " & ex.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Default mode: checks the database, reads the pending records and handles them one at a time.
    ''' Each record is generated and stored through DemoAlta, sent with EnviarSoapAsync, and the
    ''' returned code and description are stored. A failure on one record is stored against it as
    ''' 8888 and the loop continues.
    ''' </summary>
    Public Async Function RunAsync() As Task
        Try
            Console.WriteLine("Buscando facturas pendientes…")

            Try
                ' A failed connection or query ends the run without rethrowing, so Main returns
                ' normally.
                DumpAndTestConnection()
            Catch

                Console.WriteLine("Abortando: sin conexión a la base de datos.")
                Return
            End Try

            ' Consulta la BBDD en busca de facturas
            Dim lista As List(Of Listener2v.RegistroFacturacionNuevaAlta)
            Try
                lista = dbUtils.ConsultasFacturasFull()
            Catch ex As Exception
                Console.WriteLine("✖ ERROR en ConsultasFacturasFull():")
                Console.WriteLine($"  {ex.GetType().Name}: {ex.Message}")
                Return
            End Try

            If lista Is Nothing OrElse lista.Count = 0 Then
                Console.WriteLine("No hay facturas pendientes.")
                Return
            End If

            Console.WriteLine($"Se encontraron {lista.Count} factura(s).")
            Console.WriteLine(New String("─"c, 60))

            ' Por cada factura: generar XML+Huella, enviar y actualizar BBDD
            For Each alta In lista

                ' Starts as the incoming Id, so an error before GenerarAltaYGuardar returns can
                ' still be stored against the record; it is replaced by the stored Id once that
                ' call returns.
                Dim currentId As Guid? = alta.Id
                Dim errorDetailCurrent As String = Nothing

                Dim salida As (String, String)
                Try
                    ' 1) Inicializa variable interna de sistema informático
                    alta.IdSistemaInformatico = "01"

                    Console.WriteLine($"· Procesando serie={alta.NumSerieFactura}  " &
                                      $"fecha={alta.FechaExpedicionFactura:yyyy-MM-dd}")

                    ' 2) Genera y guarda XML + huella
                    Dim resultado = DemoAlta.GenerarAltaYGuardar(alta, False)
                    ' Item1 is the stored Id, Item2 the XML to send, and Item3 the record as
                    ' updated by generation; that updated record is the one EnviarSoapAsync edits
                    ' on retries.
                    currentId = resultado.Item1 ' actualizamos al Id definitivo de la BBDD
                    Dim docXml = resultado.Item2
                    Dim altaActualizada = resultado.Item3

                    ' 3) Envia a AEAT (WS de Verifactu) y captura respuesta
                    salida = Await EnviarSoapAsync(docXml, altaActualizada, maxRetries:=3)

                    ' 4) Guarda respuesta en BBDD
                    Await DemoAlta.ActualizarRespuestaAsync(resultado.Item1, salida.Item1, salida.Item2)

                    Console.WriteLine($"  → Resultado: Código={salida.Item1}  Error='{salida.Item2}'")
                    Console.WriteLine(New String("─"c, 60))
                Catch ex As Exception
                    ' Any exception from this record's steps ends up here, including ones from
                    ' EnviarSoapAsync and from storing the response, formatted as "Type: message".
                    errorDetailCurrent = $"{ex.GetType().Name}: {ex.Message}"
                    Console.WriteLine("✖ ERROR procesando factura:")
                    Console.WriteLine("  " & errorDetailCurrent)
                End Try

                ' Si ha habido error al procesarla, la guardamos en la BBDD
                If Not String.IsNullOrWhiteSpace(errorDetailCurrent) Then
                    Try

                        ' A record without an Id gets only a console line, so its error is not
                        ' stored.
                        If currentId.HasValue Then
                            Await DemoAlta.ActualizarRespuestaAsync(currentId.Value, "8888", errorDetailCurrent)
                        Else
                            ' Como caso extremo, podrías apuntarlo a un IdGeneral "vacío" o loguearlo en otro sitio.
                            Console.WriteLine("✖ No se pudo guardar respuesta local: registro_id vacío.")
                        End If

                    Catch ex As Exception
                        Console.WriteLine("✖ ERROR guardando respuesta local: " & ex.Message)
                    End Try

                    Console.WriteLine(New String("─"c, 60))
                End If
            Next

            ' Printed after the loop even when some records failed; failures show only in the
            ' per-record lines.
            Console.WriteLine("Proceso terminado.  Todas las facturas han sido tratadas.")
        Catch ex As Exception
            Console.WriteLine("✖ ERROR general en RunAsync: " & ex.Message)
            Throw
        End Try
    End Function

End Module
