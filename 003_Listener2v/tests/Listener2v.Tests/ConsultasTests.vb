Imports System.Text.RegularExpressions

''' <summary>Listener2v.exe /console /consultas browses the emitter's invoices from the console.</summary>
Public Class ConsultasTests

    Private ReadOnly w As New Workspace()
    Private ReadOnly ids As New List(Of Guid)

    Public Sub New()
        ' S01 is the newest, so the first page holds S01 to S10 and the second S11 and S12.
        For i = 1 To 12
            ids.Add(w.AddInvoice($"S{i:00}", Date.Today.AddDays(-i), "F2"))
        Next
    End Sub

    Private Function Chosen(output As String) As String
        Dim json = Regex.Match(output, """NumSerieFactura"": ""([^""]+)""")
        Return If(json.Success, json.Groups(1).Value.Substring(w.Tag.Length), Nothing)
    End Function

    <Fact>
    Public Sub PagesMoveWithinBoundsAndTheChosenRowIsWritten()
        Dim output = w.Run(String.Join(vbLf, "prev", "next", "n", "bogus", "<", "next", "2") & vbLf, "/console", "/consultas")
        Dim pages = Regex.Matches(output, "FACTURAS  \(página (\d)/2, total 12\)").Cast(Of Match)().Select(Function(m) m.Groups(1).Value)
        Assert.Equal({"1", "1", "2", "2", "2", "1", "2"}, pages)
        Assert.Contains($" 2) Serie:{w.Tag}S12", output)
        Assert.Equal("S12", Chosen(output))
        Assert.Contains($"<sum1:NumSerieFactura>{w.Tag}S12</sum1:NumSerieFactura>", File.ReadAllText(Path.Combine(w.Dir, "RegistroFacturacionNuevaAlta_Aleatorio.xml")))
    End Sub

    <Fact>
    Public Sub SerieAndIdFindTheInvoice()
        Dim bySerie = w.Run($"serie {w.Tag}S05" & vbLf, "/console", "/consultas")
        Assert.Contains($"│   Serie / Nº:         {w.Tag}S05", bySerie)
        Assert.Equal("S05", Chosen(bySerie))

        Dim byId = w.Run($"id {ids(6)}" & vbLf, "/console", "/consultas")
        Assert.Contains($"│   ID:                 {ids(6)}", byId)
        Assert.Equal("S07", Chosen(byId))

        File.Delete(Path.Combine(w.Dir, "RegistroFacturacionNuevaAlta_Aleatorio.xml"))
        Dim quit = w.Run("q" & vbLf, "/console", "/consultas")
        Assert.Null(Chosen(quit))
        Assert.False(File.Exists(Path.Combine(w.Dir, "RegistroFacturacionNuevaAlta_Aleatorio.xml")))
    End Sub
End Class
