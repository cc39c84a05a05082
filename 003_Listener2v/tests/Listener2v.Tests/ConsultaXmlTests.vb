Imports System.Xml.Linq
Imports System.Xml.Serialization
Imports Listener2v.SistemaFacturacionService

''' <summary>The AEAT consultation types read and write a RespuestaConsultaFactuSistemaFacturacion.</summary>
Public Class ConsultaXmlTests
    Private Const WS = "https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat/tike/cont/ws/"

    Private Shared ReadOnly Document As String =
        $"<tikLRRC:RespuestaConsultaFactuSistemaFacturacion xmlns:tikLRRC=""{WS}RespuestaConsultaLR.xsd"" xmlns:tik=""{WS}SuministroInformacion.xsd"">
  <tikLRRC:Cabecera><tik:IDVersion>1.0</tik:IDVersion><tik:ObligadoEmision><tik:NombreRazon>Demo SL</tik:NombreRazon><tik:NIF>B00000000</tik:NIF></tik:ObligadoEmision></tikLRRC:Cabecera>
  <tikLRRC:PeriodoImputacion><tikLRRC:Ejercicio>2026</tikLRRC:Ejercicio><tikLRRC:Periodo>03</tikLRRC:Periodo></tikLRRC:PeriodoImputacion>
  <tikLRRC:IndicadorPaginacion>N</tikLRRC:IndicadorPaginacion>
  <tikLRRC:ResultadoConsulta>ConDatos</tikLRRC:ResultadoConsulta>
  <tikLRRC:RegistroRespuestaConsultaFactuSistemaFacturacion>
    <tikLRRC:IDFactura><tik:IDEmisorFactura>B00000000</tik:IDEmisorFactura><tik:NumSerieFactura>A-1</tik:NumSerieFactura><tik:FechaExpedicionFactura>04-03-2026</tik:FechaExpedicionFactura></tikLRRC:IDFactura>
    <tikLRRC:DatosRegistroFacturacion>
      <tikLRRC:NombreRazonEmisor>Demo SL</tikLRRC:NombreRazonEmisor><tikLRRC:TipoFactura>R1</tikLRRC:TipoFactura>
      <tikLRRC:ImporteRectificacion><tik:BaseRectificada>10.00</tik:BaseRectificada><tik:CuotaRectificada>2.10</tik:CuotaRectificada></tikLRRC:ImporteRectificacion>
      <tikLRRC:DescripcionOperacion>Venta</tikLRRC:DescripcionOperacion>
      <tikLRRC:Desglose><tik:DetalleDesglose><tik:ClaveRegimen>01</tik:ClaveRegimen><tik:OperacionExenta>E2</tik:OperacionExenta><tik:BaseImponibleOimporteNoSujeto>100.00</tik:BaseImponibleOimporteNoSujeto></tik:DetalleDesglose>
        <tik:DetalleDesglose><tik:ClaveRegimen>01</tik:ClaveRegimen><tik:CalificacionOperacion>S1</tik:CalificacionOperacion><tik:TipoImpositivo>21</tik:TipoImpositivo><tik:BaseImponibleOimporteNoSujeto>10.00</tik:BaseImponibleOimporteNoSujeto><tik:CuotaRepercutida>2.10</tik:CuotaRepercutida></tik:DetalleDesglose></tikLRRC:Desglose>
      <tikLRRC:CuotaTotal>2.10</tikLRRC:CuotaTotal><tikLRRC:ImporteTotal>112.10</tikLRRC:ImporteTotal>
      <tikLRRC:Encadenamiento><tikLRRC:PrimerRegistro>S</tikLRRC:PrimerRegistro></tikLRRC:Encadenamiento>
      <tikLRRC:FechaHoraHusoGenRegistro>2026-03-04T10:00:00+01:00</tikLRRC:FechaHoraHusoGenRegistro><tikLRRC:Huella>ABC123</tikLRRC:Huella>
    </tikLRRC:DatosRegistroFacturacion>
    <tikLRRC:DatosPresentacion><tik:NIFPresentador>B00000000</tik:NIFPresentador><tik:TimestampPresentacion>2026-03-04T10:00:05+01:00</tik:TimestampPresentacion></tikLRRC:DatosPresentacion>
    <tikLRRC:EstadoRegistro><tikLRRC:EstadoRegistro>Correcta</tikLRRC:EstadoRegistro></tikLRRC:EstadoRegistro>
  </tikLRRC:RegistroRespuestaConsultaFactuSistemaFacturacion>
</tikLRRC:RespuestaConsultaFactuSistemaFacturacion>"

    <Fact>
    Public Sub ReadsOneRecordAndWritesItBack()
        Dim serializer As New XmlSerializer(GetType(RespuestaConsultaFactuSistemaFacturacionType),
                                            New XmlRootAttribute("RespuestaConsultaFactuSistemaFacturacion") With {.Namespace = WS & "RespuestaConsultaLR.xsd"})
        Dim answer = CType(serializer.Deserialize(New StringReader(Document)), RespuestaConsultaFactuSistemaFacturacionType)

        Assert.Equal(VersionType.Item10, answer.Cabecera.IDVersion)
        Assert.Equal("B00000000", CType(answer.Cabecera.Item, ObligadoEmisionConsultaType).NIF)
        Assert.Equal((IndicadorPaginacionType.N, ResultadoConsultaType.ConDatos), (answer.IndicadorPaginacion, answer.ResultadoConsulta))
        Dim record = Assert.Single(answer.RegistroRespuestaConsultaFactuSistemaFacturacion)
        Assert.Equal("A-1", record.IDFactura.NumSerieFactura)
        Dim datos = record.DatosRegistroFacturacion
        Assert.Equal(("R1", "112.10", "ABC123", "2.10"), (datos.TipoFactura, datos.ImporteTotal, datos.Huella, datos.ImporteRectificacion.CuotaRectificada))
        Assert.Equal(New Object() {OperacionExentaType.E2, CalificacionOperacionType.S1}, datos.Desglose.Select(Function(d) d.Item))
        Assert.Equal(PrimerRegistroCadenaType.S, datos.Encadenamiento.Item)
        Assert.Equal("B00000000", record.DatosPresentacion.NIFPresentador)
        Assert.Equal("Correcta", record.EstadoRegistro.EstadoRegistro)

        Dim written As New StringWriter()
        serializer.Serialize(written, answer)
        Assert.True(XNode.DeepEquals(WithoutDeclarations(Document), WithoutDeclarations(written.ToString())), written.ToString())
    End Sub

    Private Shared Function WithoutDeclarations(xml As String) As XElement
        Dim root = XElement.Parse(xml)
        root.DescendantsAndSelf().Attributes().Where(Function(a) a.IsNamespaceDeclaration).Remove()
        Return root
    End Function
End Class
