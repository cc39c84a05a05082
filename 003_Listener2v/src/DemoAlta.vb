' Builds the outgoing registration request for an invoice record and stores the tax service's
' reply code and message against that record in SQLite. GenerarAltaYGuardar hands the record to
' utils.MakeXMLFile, prints it as indented JSON, and returns its Id, the operation XML built by
' VeriFactuComposerAlta10 and the record itself. ActualizarRespuestaAsync then uses that Id to
' update the matching registro_facturacion row. The classes at the end are data holders whose
' defaults fill in any values the caller leaves unset.
Imports System.Data.SQLite          ' Cliente nativo
Imports System.Data.Common
Imports System.Text.Json

Module DemoAlta

    ' ───────────────── Conexión ─────────────────
    Private Function ConnStr() As String
        ' Both methods use the connection string from VerifactuOrchestrator, so the update goes to
        ' the same database the orchestrator works with.
        Return VerifactuOrchestrator.ConnStr()
    End Function


    ''' <summary>
    ''' Genera el XML de alta, lo serializa a JSON y construye el XML final
    ''' de la operación <i>AltaRegFactuSistemaFacturacion</i>.
    ''' </summary>
    Public Function GenerarAltaYGuardar(consultedAlta As RegistroFacturacionNuevaAlta, Optional isRandom As Boolean = False) As (Guid, String, RegistroFacturacionNuevaAlta)

        ' This runs before the JSON dump and before the XML is composed, so an exception here
        ' stops both.
        Call utils.MakeXMLFile(consultedAlta)

        ' ——— Vuelca a JSON y devuelve XML de operación ———
        Console.WriteLine(JsonSerializer.Serialize(consultedAlta, New JsonSerializerOptions With {
                                                     .WriteIndented = True
                                                 }))

        ' Id must already be set, because reading .Value on an empty Guid? throws
        ' InvalidOperationException.
        Return (consultedAlta.Id.Value, VeriFactuComposerAlta10.BuildDocumentoAlta(consultedAlta).OuterXml, consultedAlta)

    End Function

    ' ------------------------------------------------------------------
    Private Sub Log(msg As String)
        Console.WriteLine(msg)
    End Sub

    ' ------------------------------------------------------------------
    Public Async Function ActualizarRespuestaAsync(
                         regId As Guid,
                         codigo As String,
                         mensaje As String) As Task

        ' These logged lines mark the start and end of each update in the console output.
        Log("—--- Iniciando UPDATE de respuesta (SQLite) —---")
        Log($"Parámetros: id={regId}, codigo={codigo}, mensaje={mensaje}")
        Console.WriteLine()

        Const sql As String = "
UPDATE registro_facturacion
   SET respuesta_id    = @cod,
       respuesta_error = @msg
 WHERE id = @id;"

        Using cn As New SQLiteConnection(ConnStr())

            cn.Open()

            Using cmd As New SQLiteCommand(sql, cn)

                ' Adicionalmente en SQLite, asignamos explícitamente el DbType para cada parámetro:
                cmd.Parameters.Add("@cod", DbType.Int32).Value = Integer.Parse(codigo)
                cmd.Parameters.Add("@msg", DbType.String).Value = mensaje
                ' The "D" format gives lowercase hyphenated text such as
                ' 3f2504e0-4f89-11d3-9a0c-0305e82c3301, so the update only finds ids that were
                ' stored in that same text form.
                cmd.Parameters.Add("@id", DbType.String).Value = regId.ToString("D")
                cmd.CommandTimeout = 15

                ' An id with no matching row does not raise an error, and the count logged on the
                ' next line is simply 0.
                Dim updated = cmd.ExecuteNonQuery()
                Log($"✔ Filas afectadas: {updated}")
            End Using
        End Using

        Log("—--- Fin de ActualizarRespuesta (SQLite) —---" & Environment.NewLine)
    End Function

End Module

' =============================================================
' === Modelos auxiliares copiados 1-a-1 del proyecto VB.NET ===
' =============================================================

Public Class UltimaFacturaRef
    Public Property IDEmisorFactura As String = String.Empty
    Public Property NumSerieFactura As String = String.Empty
    Public Property FechaExpedicionFactura As Date = Date.Today
End Class

Public Class Destinatario
    Public Property NombreRazon As String = String.Empty
    Public Property NIF As String = String.Empty
    Public Property TipoDocumento As String = String.Empty
    Public Property CodigoPais As String = String.Empty
    Public Property IDOtro As String = String.Empty
End Class

Public Class DesgloseFactura
    ''' <summary>
    ''' These defaults apply when a caller adds a line without setting them, so ClaveRegimen is "01"
    ''' and CalificacionOperacion is "S1".
    ''' </summary>
    Public Property ClaveRegimen As String = "01"
    Public Property CalificacionOperacion As String = "S1"
    Public Property TipoImpositivo As Decimal = 0D
    Public Property BaseImponibleOimporteNoSujeto As Decimal = 0D
    Public Property CuotaRepercutida As Decimal = 0D
End Class

Public Class RegistroFacturacionNuevaAlta
    ' --- Encabezado Factura
    Public Property Id As Guid? = Nothing
    Public Property IDEmisorFactura As String = String.Empty
    Public Property NumSerieFactura As String = String.Empty
    Public Property FechaExpedicionFactura As Date = Date.Today
    Public Property NombreRazonEmisor As String = String.Empty
    Public Property Subsanacion As String = "N"
    Public Property DescripcionOperacion As String = String.Empty
    ''' <summary>
    ''' Unlike its neighbours, TipoFactura has no default and stays Nothing until it is assigned.
    ''' </summary>
    Public Property TipoFactura As String

    ' --- Colecciones anidadas
    Public Destinatarios As New List(Of Destinatario)
    Public DetalleDesglose As New List(Of DesgloseFactura)
    Public FacturasRectificadas As New List(Of UltimaFacturaRef)
    Public FacturasSustituidas As New List(Of UltimaFacturaRef)
    Public RegistroAnterior As New UltimaFacturaRef
    Public Property HuellaRegistroAnterior As String = String.Empty

    ' --- Importes
    Public Property CuotaTotal As Decimal = 0D
    Public Property ImporteTotal As Decimal = 0D

    ' --- Datos SIF
    Public Property NombreRazonSIF As String = String.Empty
    Public Property NIFSIF As String = String.Empty
    Public Property NombreSistemaInformatico As String = String.Empty
    Public Property IdSistemaInformatico As String = String.Empty
    Public Property VersionSistema As String = String.Empty
    Public Property NumeroInstalacion As Int32 = 1
    Public Property TipoUsoPosibleMultiOT As Char = "N"c
    Public Property IndicadorMultiplesOT As Char = "N"c

    ' --- Encadenamiento
    Public Property FechaHoraGenRegistro As DateTime = utils.GetNetworkTime()
    Public Property TipoHuella As String = String.Empty
    Public Property Huella As String = String.Empty
End Class

Public Class Variants
    Private isRectificada As Boolean = False
End Class
