Imports System.Data.SQLite

''' <summary>
''' A folder holding the invoice database (made from schema.sql) and a crypt database for the SIF's
''' NIF, where Listener2v.exe runs as a process the way its users start it.
''' </summary>
Public Class Workspace
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "l2v-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Home As String = Path.Combine(Dir, "home")
    ''' <summary>Prefix of every series number, so that the AEAT stand-in meets each invoice once.</summary>
    Public ReadOnly Tag As String = Guid.NewGuid().ToString("N").Substring(0, 6)
    Public CryptDb As String
    Public SoapUrl As String = If(Environment.GetEnvironmentVariable("VERIFACTU_SOAP_URL"), "http://127.0.0.1:18080/")
    Public SenderExe As String

    Public Sub New(Optional withTables As Boolean = True)
        Directory.CreateDirectory(Home)
        If withTables Then Exec(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")))
        CryptDb = MakeCryptDb("B00000000")
    End Sub

    Public ReadOnly Property Db As String
        Get
            Return Path.Combine(Dir, "C:\Work\Db\verifactu_local.sqlite")
        End Get
    End Property

    ''' <summary>Runs the SQL with values bound as @p0, @p1… and returns the first column of the first row.</summary>
    Public Function Exec(sql As String, ParamArray values() As Object) As Object
        Using cn As New SQLiteConnection($"Data Source={Db};Version=3;"), cmd As New SQLiteCommand(sql, cn)
            cn.Open()
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Function AddInvoice(serie As String, fecha As Date, tipo As String, Optional nif As String = Nothing,
                               Optional respuesta As Integer? = Nothing) As Guid
        Dim id = Guid.NewGuid()
        Exec("INSERT INTO registro_facturacion (id, id_emisor_factura, num_serie_factura, fecha_expedicion, nombre_razon_emisor,
              cuota_total, importe_total, descripcion_operacion, tipo_huella, tipo_factura, fecha_hora_gen, respuesta_id, respuesta_error)
              VALUES (@p0, 'B00000000', @p1, @p2, 'Demo SL', 21, 121, 'Venta', '01', @p3, @p4, @p5, @p6)",
             id.ToString("D"), Tag & serie, fecha.ToString("yyyy-MM-dd"), tipo, fecha.ToString("s"), respuesta,
             If(respuesta.HasValue, "answered before", Nothing))
        Exec("INSERT INTO desglose_factura VALUES (@p0, '01', 'S1', 21, 100, 21)", id.ToString("D"))
        If nif IsNot Nothing Then Exec("INSERT INTO destinatario (registro_id, nombre_razon, nif) VALUES (@p0, 'Cliente', @p1)", id.ToString("D"), nif)
        Return id
    End Function

    Public Function Answer(serie As String) As (Code As Long?, Text As String)
        Using cn As New SQLiteConnection($"Data Source={Db};Version=3;"),
              cmd As New SQLiteCommand("SELECT respuesta_id, respuesta_error FROM registro_facturacion WHERE num_serie_factura = @s", cn)
            cn.Open()
            cmd.Parameters.AddWithValue("@s", Tag & serie)
            Using rdr = cmd.ExecuteReader()
                rdr.Read()
                Return (If(rdr.IsDBNull(0), CType(Nothing, Long?), rdr.GetInt64(0)), If(rdr.IsDBNull(1), Nothing, rdr.GetString(1)))
            End Using
        End Using
    End Function

    ''' <summary>The folder where EnviarSoapAsync keeps the attempts of one invoice.</summary>
    Public Function Attempts(serie As String, fecha As Date) As String
        Return Path.Combine(Home, "Verifactu Attempts", Date.Today.ToString("yyyyMMdd"), $"B00000000_{Tag}{serie}_{fecha:yyyyMMdd}")
    End Function

    ''' <summary>Runs mono Listener2v.exe in this folder and returns what it printed.</summary>
    Public Function Run(input As String, ParamArray args() As String) As String
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Listener2v.exe")
        Dim psi As New ProcessStartInfo("mono", $"""{exe}"" " & String.Join(" ", args)) With {
            .UseShellExecute = False, .WorkingDirectory = Dir,
            .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.EnvironmentVariables("HOME") = Home
        psi.EnvironmentVariables("VERIFACTU_SOAP_URL") = SoapUrl
        psi.EnvironmentVariables("VERIFACTU_CRYPT_DB") = CryptDb
        If SenderExe IsNot Nothing Then psi.EnvironmentVariables("VERIFACTU_SENDER_EXE") = SenderExe
        Using p = Process.Start(psi)
            Dim err = p.StandardError.ReadToEndAsync()
            p.StandardInput.Write(input)
            p.StandardInput.Close()
            Dim output = p.StandardOutput.ReadToEndAsync()
            Dim exited = p.WaitForExit(120000)
            If Not exited Then p.Kill()
            Assert.True(exited)
            Return output.Result & err.Result
        End Using
    End Function

    ''' <summary>A crypt database holding a certificate for the NIF, made by stubs/make_crypt_db.py.</summary>
    Public Function MakeCryptDb(nif As String) As String
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(root, "stubs"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        Dim target = Path.Combine(Dir, nif & ".sqlite")
        Using p = Process.Start(New ProcessStartInfo("python3", $"""{Path.Combine(root, "stubs", "make_crypt_db.py")}"" {nif} ""{target}""") With {.UseShellExecute = False})
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
        Return target
    End Function
End Class
