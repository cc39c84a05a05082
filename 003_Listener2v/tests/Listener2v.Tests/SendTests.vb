''' <summary>Listener2v.exe /console sends the pending invoices and stores the answers.</summary>
Public Class SendTests

    <Fact>
    Public Sub PendingInvoicesAreSentOnceAndTheirAnswersStored()
        Dim w As New Workspace()
        Dim day = Date.Today.AddDays(-3)
        Dim done = w.AddInvoice("DONE", day.AddDays(-1), "F1", "12345678Z", respuesta:=0)
        Dim ok = w.AddInvoice("OK", day, "F1", "12345678Z")
        w.Exec("UPDATE registro_facturacion SET registro_anterior_id = @p0, huella_registro_anterior = @p1 WHERE id = @p2",
               done.ToString("D"), New String("a"c, 64), ok.ToString("D"))
        w.AddInvoice("BADNIF", day, "F1", "12345678A")
        w.AddInvoice("TICKET", day, "F2")
        w.AddInvoice("NOID", day, "F1", "")

        Dim output = w.Run("", "/console")
        Assert.Contains("Se encontraron 4 factura(s).", output)
        For Each serie In {"OK", "BADNIF", "TICKET", "NOID"}
            Assert.Equal((CType(0L, Long?), "none"), w.Answer(serie))
            Assert.True(File.Exists(Path.Combine(w.Attempts(serie, day), "01_request.xml")), serie)
        Next
        Assert.Equal("answered before", w.Answer("DONE").Text)
        Assert.False(Directory.Exists(w.Attempts("DONE", day.AddDays(-1))))
        ' Chained to the record before it: the stand-in accepted the Huella computed with its fingerprint.
        Assert.Contains($"<sum1:RegistroAnterior><sum1:IDEmisorFactura>B00000000</sum1:IDEmisorFactura><sum1:NumSerieFactura>{w.Tag}DONE</sum1:NumSerieFactura>" &
                        $"<sum1:FechaExpedicionFactura>{day.AddDays(-1):dd-MM-yyyy}</sum1:FechaExpedicionFactura><sum1:Huella>{New String("A"c, 64)}</sum1:Huella></sum1:RegistroAnterior>",
                        File.ReadAllText(Path.Combine(w.Attempts("OK", day), "01_request.xml")))
        Assert.True(File.Exists(Path.Combine(w.Dir, "RegistroFacturacionNuevaAlta_Aleatorio.xml")))
        ' An F1 whose only recipient has neither NIF nor IDOtro goes as F2, without recipients.
        Dim noId = File.ReadAllText(Path.Combine(w.Attempts("NOID", day), "01_request.xml"))
        Assert.Contains("<sum1:TipoFactura>F2</sum1:TipoFactura>", noId)
        Assert.DoesNotContain("Destinatarios", noId)

        ' 1108: the recipient goes, the invoice is resent as F2 and accepted.
        Assert.True(File.Exists(Path.Combine(w.Attempts("BADNIF", day), "01_response_1108.xml")))
        Dim resent = File.ReadAllText(Path.Combine(w.Attempts("BADNIF", day), "02_request.xml"))
        Assert.Contains("<sum1:TipoFactura>F2</sum1:TipoFactura>", resent)
        Assert.Contains("<sum1:Subsanacion>S</sum1:Subsanacion>", resent)
        Assert.Contains("<sum1:FacturaSinIdentifDestinatarioArt61d>S</sum1:FacturaSinIdentifDestinatarioArt61d>", resent)
        Assert.DoesNotContain("Destinatarios", resent)

        Assert.Contains("No hay facturas pendientes.", w.Run("", "/console"))

        ' An accepted invoice sent again without Subsanacion S: 3000, not retried.
        w.Exec("UPDATE registro_facturacion SET respuesta_id = NULL WHERE num_serie_factura = @p0", w.Tag & "TICKET")
        w.Run("", "/console")
        Assert.Equal(3000L, w.Answer("TICKET").Code)
        Assert.False(File.Exists(Path.Combine(w.Attempts("TICKET", day), "02_request.xml")))
    End Sub

    <Fact>
    Public Sub FaultsAndHttpErrorsComeBackAsCodes()
        Dim w As New Workspace()
        w.AddInvoice("NOTYPE", Date.Today, Nothing)
        w.Run("", "/console")
        Assert.Equal((CType(4102L, Long?), "Codigo[4102].Faltan elementos obligatorios: TipoFactura"), w.Answer("NOTYPE"))

        For Each answer In {(ScriptedServer.Http("403 Forbidden", "<html>Error de identificación</html>"), 403L, "HTTP 403 Forbidden. La AEAT indica un problema de identificación"),
                            (ScriptedServer.Http("200 OK", "<!DOCTYPE html><html></html>"), 8403L, "La AEAT ha devuelto una página HTML")}
            w.Exec("UPDATE registro_facturacion SET respuesta_id = NULL")
            Using server As New ScriptedServer(answer.Item1)
                w.SoapUrl = server.Url
                w.Run("", "/console")
            End Using
            Assert.Equal(answer.Item2, w.Answer("NOTYPE").Code)
            Assert.StartsWith(answer.Item3, w.Answer("NOTYPE").Text)
        Next
    End Sub

    <Fact>
    Public Sub HelperSendsWhenHttpClientAndHttpWebRequestFail()
        Dim w As New Workspace()
        w.AddInvoice("HELPER", Date.Today, "F2")
        Dim correcto = "<env:Envelope xmlns:env=""http://schemas.xmlsoap.org/soap/envelope/""><env:Body><tikR:RespuestaLinea xmlns:tikR=""" &
                       "https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat/tike/cont/ws/RespuestaSuministro.xsd"">" &
                       "<tikR:EstadoRegistro>Correcto</tikR:EstadoRegistro></tikR:RespuestaLinea></env:Body></env:Envelope>"
        Using server As New ScriptedServer(Nothing, Nothing, ScriptedServer.Http("200 OK", correcto))
            w.SoapUrl = server.Url
            Dim output = w.Run("", "/console")
            Assert.Contains("[SOAP] Fallback HttpWebRequest falló; probando helper externo.", output)
        End Using
        Assert.Equal((CType(0L, Long?), "none"), w.Answer("HELPER"))
        Assert.Equal(correcto, File.ReadAllText(Path.Combine(w.Attempts("HELPER", Date.Today), "01_response.xml")))

        ' A helper that fills its error pipe before it answers.
        w.AddInvoice("NOISY", Date.Today, "F2")
        w.SenderExe = Path.Combine(w.Dir, "noisy.sh")
        File.WriteAllText(w.SenderExe, $"#!/bin/sh{vbLf}head -c 200000 /dev/zero >&2{vbLf}exec mono ""{Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AeatHttpSender.exe")}"" ""$@""{vbLf}")
        Process.Start("chmod", $"+x ""{w.SenderExe}""").WaitForExit()
        Using server As New ScriptedServer(Nothing, Nothing, ScriptedServer.Http("200 OK", correcto))
            w.SoapUrl = server.Url
            w.Run("", "/console")
        End Using
        Assert.Equal((CType(0L, Long?), "none"), w.Answer("NOISY"))
    End Sub

    <Fact>
    Public Sub SubstituteInvoiceCarriesNoTipoRectificativa()
        Dim alta As New Listener2v.RegistroFacturacionNuevaAlta With {.TipoFactura = "F3", .IDEmisorFactura = "B00000000", .NumSerieFactura = "S-1"}
        alta.FacturasSustituidas.Add(New Listener2v.UltimaFacturaRef With {.IDEmisorFactura = "B00000000", .NumSerieFactura = "T-1"})
        Dim xml = VeriFactuComposerAlta10.BuildDocumentoAlta(alta).OuterXml
        Assert.Contains("<sum1:TipoFactura>F3</sum1:TipoFactura><sum1:FacturasSustituidas><sum1:IDFacturaSustituida>", xml)
        Assert.DoesNotContain("TipoRectificativa", xml)
    End Sub

    <Fact>
    Public Sub MissingCertificateOrTablesAreReported()
        Dim w As New Workspace()
        w.AddInvoice("NOCERT", Date.Today, "F2")
        w.CryptDb = w.MakeCryptDb("B11111111")
        Assert.Contains("✖ ERROR cargando certificado desde crypt.sqlite", w.Run("", "/console"))
        Assert.Equal((CType(8888L, Long?), "InvalidOperationException: No se ha podido cargar NINGÚN certificado para el emisor 'B00000000' desde crypt.sqlite."),
                     w.Answer("NOCERT"))

        Dim empty As New Workspace(withTables:=False)
        Dim output = empty.Run("", "/console")
        Assert.Contains("✖ ERROR en ConsultasFacturasFull():", output)
        Assert.Contains("no such table: registro_facturacion", output)
        Assert.DoesNotContain("Proceso terminado", output)
    End Sub
End Class
