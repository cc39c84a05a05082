''' <summary>Listener2v.exe /console /export writes every answered invoice as XML.</summary>
Public Class ExportTests

    <Fact>
    Public Sub AnsweredInvoicesAreExportedOneFileEach()
        Dim w As New Workspace()
        Dim day = New Date(2026, 3, 4)
        w.AddInvoice("A 1", day, "F1", "12345678Z", respuesta:=0)
        w.AddInvoice("A2", day, "F2", respuesta:=1108)
        w.AddInvoice("PENDING", day, "F2")
        Dim exports = Path.Combine(w.Home, "Verifactu Exports")

        Assert.Contains("Export completado: 2 fichero(s)", w.Run("", "/console", "/export"))
        Dim first = $"B00000000_{w.Tag}A_1_20260304.xml"
        Assert.Equal({first, $"B00000000_{w.Tag}A2_20260304.xml"}, Directory.GetFiles(exports).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        Dim xml = File.ReadAllText(Path.Combine(exports, first))
        Assert.StartsWith("<soapenv:Envelope", xml)
        Assert.Contains($"<sum1:NumSerieFactura>{w.Tag}A 1</sum1:NumSerieFactura>", xml)
        Assert.Contains("<sum1:NIF>12345678Z</sum1:NIF>", xml)

        w.Run("", "/console", "/export")
        Assert.Equal(4, Directory.GetFiles(exports).Length)
        Assert.True(File.Exists(Path.Combine(exports, $"B00000000_{w.Tag}A_1_20260304_2.xml")))

        Dim none As New Workspace()
        none.AddInvoice("PENDING", day, "F2")
        Assert.Contains("No hay facturas que exportar.", none.Run("", "/console", "/export"))
        Assert.Empty(Directory.GetFiles(Path.Combine(none.Home, "Verifactu Exports")))
    End Sub
End Class
