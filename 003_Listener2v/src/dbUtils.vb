' Reads the current emitter's invoice records from SQLite and assembles them into
' RegistroFacturacionNuevaAlta objects with breakdown lines, recipients, previous record and
' related invoices. There are three entry points: two batch loaders (pending or recently answered
' with code 8888, and already answered) and an interactive console pager with direct search. Each
' entry point opens its own connection from ConnStr and reads the header rows. A second pass then
' calls the Cargar helpers on that same connection. EmisorActual is cached in a shared field after
' its first successful lookup and filters every header query. CargarFacturasRelacionadas writes to
' the console, so even the batch loaders produce console output.
Imports System.Data.SQLite



''' <summary>
''' Utilidades de acceso a la base de datos para consultas y visualización de facturas.
''' Gestiona la conexión SQLite y proporciona métodos para buscar facturas con el desglose y relacionadas.
''' </summary>
Public Class dbUtils

    ''' <summary>
    ''' Backing cache for EmisorActual, shared by every call in the process. It stays unset until a
    ''' lookup finds a row, and no code shown clears it once it is set.
    ''' </summary>
    Private Shared _emisorActual As String

    ''' <summary>
    ''' Recupera las facturas del emisor pendientes de respuesta o rechazadas con el código 8888 en el último mes,
    ''' incluyendo registros anteriores y relacionadas.
    ''' </summary>
    Public Shared Function ConsultasFacturasFull() As List(Of RegistroFacturacionNuevaAlta)
        ' This list and the tuple list below hold the same instances, so the second pass fills in
        ' the very objects that are returned.
        Dim facturas As New List(Of RegistroFacturacionNuevaAlta)()

        ' One connection serves the header query and every helper query for all rows. It is closed
        ' only when this Using ends, after the second pass.
        Using conn As New SQLiteConnection(ConnStr)
            conn.Open()

            ' Pairs each invoice with its registro_anterior_id. That id is not stored on the
            ' object, and it is still needed after the reader has been disposed.
            Dim filas As New List(Of (f As RegistroFacturacionNuevaAlta, prevId As Guid?))

            ' Keeps rows with no response yet, plus rows answered with code 8888 whose issue date
            ' falls within the last month; SQLite's date('now') is evaluated in UTC. Newest issue
            ' date comes first, with ties ordered by generation time. The reader indexes 0 to 13
            ' below depend on this exact column order.
            Using cmd As New SQLiteCommand("
SELECT  id,id_emisor_factura,num_serie_factura,fecha_expedicion,
        nombre_razon_emisor,cuota_total,importe_total,
        registro_anterior_id,
        id_sistema_informatico,version_sistema,
        descripcion_operacion,tipo_huella,huella_registro_anterior,tipo_factura
FROM    registro_facturacion
WHERE   id_emisor_factura = @emisor
  AND (
        respuesta_id IS NULL
        OR (" & vbLf & "             respuesta_id = @errcode" & vbLf & "         AND date(fecha_expedicion) >= date('now','-1 month')" & vbLf & "        )" & vbLf & "      )
ORDER   BY fecha_expedicion DESC, fecha_hora_gen DESC;", conn)

                ' The first time EmisorActual is read, it may run its own query on a separate
                ' connection.
                cmd.Parameters.Add("@emisor", DbType.String).Value = EmisorActual
                cmd.Parameters.Add("@errcode", DbType.Int32).Value = 8888

                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        ' Column 7 is skipped here and kept in the tuple instead. Amounts go
                        ' through GetDec, so NULL reads as 0 and text-stored numbers still
                        ' convert. Optional text goes through GetNullableString, while columns 0
                        ' to 4 are read without a NULL check.
                        Dim f As New RegistroFacturacionNuevaAlta With {
                        .Id = rdr.GetGuid(0),
                        .IDEmisorFactura = rdr.GetString(1),
                        .NumSerieFactura = rdr.GetString(2),
                        .FechaExpedicionFactura = rdr.GetDateTime(3),
                        .NombreRazonEmisor = rdr.GetString(4),
                        .CuotaTotal = GetDec(rdr, 5),
                        .ImporteTotal = GetDec(rdr, 6),
                        .IdSistemaInformatico = GetNullableString(rdr, 8),
                        .VersionSistema = GetNullableString(rdr, 9),
                        .DescripcionOperacion = GetNullableString(rdr, 10),
                        .TipoHuella = GetNullableString(rdr, 11),
                        .HuellaRegistroAnterior = GetNullableString(rdr, 12),
                        .TipoFactura = GetNullableString(rdr, 13)
                    }

                        filas.Add((f, If(rdr.IsDBNull(7), Nothing, rdr.GetGuid(7))))
                        facturas.Add(f)
                    End While
                End Using
            End Using

            ' The second pass runs after the reader is disposed, so each helper issues its own
            ' command with no reader open on the connection. Each row costs up to four more
            ' queries; 50 invoices can mean up to 200.
            For Each tuple In filas
                If tuple.prevId.HasValue Then
                    CargarRegistroAnterior(conn, tuple.f, tuple.prevId.Value)
                End If

                ' Siempre carga desglose, destinatarios y relacionadas (cualquier tipo de factura)
                CargarDesglose(conn, tuple.f)
                CargarDestinatarios(conn, tuple.f)
                ' For invoices whose TipoFactura contains "R", this prints a related-invoices
                ' block or a "none found" line, so this batch method also writes to the console.
                CargarFacturasRelacionadas(conn, tuple.f)
            Next
        End Using

        Return facturas
    End Function

    ''' <summary>
    ''' Recupera las facturas del emisor que ya tienen respuesta, incluyendo registros anteriores y relacionadas.
    ''' </summary>
    Public Shared Function ConsultasFacturasNoPendientesFull() As List(Of RegistroFacturacionNuevaAlta)
        ' Builds the same shape of result as ConsultasFacturasFull; only the filter on
        ' respuesta_id differs.
        Dim facturas As New List(Of RegistroFacturacionNuevaAlta)()

        Using conn As New SQLiteConnection(ConnStr)
            conn.Open()

            Dim filas As New List(Of (f As RegistroFacturacionNuevaAlta, prevId As Guid?))

            ' Keeps only rows that already have a response id, with no date limit. Rows answered
            ' with 8888 in the last month therefore appear both here and in ConsultasFacturasFull.
            Using cmd As New SQLiteCommand("
SELECT  id,id_emisor_factura,num_serie_factura,fecha_expedicion,
        nombre_razon_emisor,cuota_total,importe_total,
        registro_anterior_id,
        id_sistema_informatico,version_sistema,
        descripcion_operacion,tipo_huella,huella_registro_anterior,tipo_factura
FROM    registro_facturacion
WHERE   id_emisor_factura = @emisor
  AND   respuesta_id IS NOT NULL
ORDER   BY fecha_expedicion DESC, fecha_hora_gen DESC;", conn)

                cmd.Parameters.Add("@emisor", DbType.String).Value = EmisorActual

                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        Dim f As New RegistroFacturacionNuevaAlta With {
                        .Id = rdr.GetGuid(0),
                        .IDEmisorFactura = rdr.GetString(1),
                        .NumSerieFactura = rdr.GetString(2),
                        .FechaExpedicionFactura = rdr.GetDateTime(3),
                        .NombreRazonEmisor = rdr.GetString(4),
                        .CuotaTotal = GetDec(rdr, 5),
                        .ImporteTotal = GetDec(rdr, 6),
                        .IdSistemaInformatico = GetNullableString(rdr, 8),
                        .VersionSistema = GetNullableString(rdr, 9),
                        .DescripcionOperacion = GetNullableString(rdr, 10),
                        .TipoHuella = GetNullableString(rdr, 11),
                        .HuellaRegistroAnterior = GetNullableString(rdr, 12),
                        .TipoFactura = GetNullableString(rdr, 13)
                    }

                        filas.Add((f, If(rdr.IsDBNull(7), Nothing, rdr.GetGuid(7))))
                        facturas.Add(f)
                    End While
                End Using
            End Using

            ' Same second pass as the pending loader, including the console output from
            ' CargarFacturasRelacionadas.
            For Each tuple In filas
                If tuple.prevId.HasValue Then
                    CargarRegistroAnterior(conn, tuple.f, tuple.prevId.Value)
                End If

                CargarDesglose(conn, tuple.f)
                CargarDestinatarios(conn, tuple.f)
                CargarFacturasRelacionadas(conn, tuple.f)
            Next
        End Using

        Return facturas
    End Function


    Public Shared ReadOnly Property ConnStr As String
        Get
            ' Every connection in this class is built from this string, which is fetched anew on
            ' each access.
            Return VerifactuOrchestrator.ConnStr()
        End Get
    End Property

    ''' <summary>
    ''' Muestra facturas paginadas y permite seleccionarlas o buscarlas por ID o número de serie.
    ''' </summary>
    ''' <returns>La factura seleccionada o Nothing si se cancela</returns>
    Public Shared Function ConsultasFacturas() As RegistroFacturacionNuevaAlta

        ' Rows per page. It sets LIMIT/OFFSET, the page count and the bound on "next".
        Const pageSize = 10
        ' Zero-based page index, shown to the user as pageIndex + 1.
        Dim pageIndex = 0

        Using conn As New SQLiteConnection(ConnStr)
            conn.Open()

            Dim totalFacturas As Integer
            ' Counted once before the loop, so the page count and the "next" bound stay fixed
            ' while browsing, even if rows are added meanwhile.
            Using cmdCount As New SQLiteCommand("
SELECT COUNT(*)
FROM   registro_facturacion
WHERE  id_emisor_factura = @emisor;", conn)
                cmdCount.Parameters.Add("@emisor", DbType.String).Value = EmisorActual
                totalFacturas = CInt(cmdCount.ExecuteScalar())
            End Using

            ' With no invoices for the emitter, the method returns before any paging or prompt.
            If totalFacturas = 0 Then
                Console.WriteLine("No hay facturas.")
                Return Nothing
            End If

            ' Each pass reruns the page query. The loop ends only through a Return: a numbered
            ' pick, a successful direct search, q, or empty or ended input. Unknown commands and
            ' failed searches simply redraw the same page.
            While True
                Dim facturas As New List(Of RegistroFacturacionNuevaAlta)()
                Dim filas As New List(Of (f As RegistroFacturacionNuevaAlta, prevId As Guid?))

                Console.Clear()
                ' VB's / divides as Double, so the ceiling works as expected: 23 invoices gives
                ' 2.3, which rounds up to 3 pages.
                Dim totalPaginas As Integer = CInt(Math.Ceiling(totalFacturas / pageSize))
                Console.WriteLine($"FACTURAS  (página {pageIndex + 1}/{totalPaginas}, total {totalFacturas})")
                Console.WriteLine(New String("-"c, 108))

                Using cmd As New SQLiteCommand("
SELECT  id,id_emisor_factura,num_serie_factura,fecha_expedicion,
        nombre_razon_emisor,cuota_total,importe_total,
        registro_anterior_id,
        id_sistema_informatico,version_sistema,
        descripcion_operacion,tipo_huella,huella_registro_anterior,tipo_factura
FROM    registro_facturacion
WHERE   id_emisor_factura = @emisor
ORDER   BY fecha_expedicion DESC, fecha_hora_gen DESC
LIMIT  @lim OFFSET @ofs;", conn)

                    cmd.Parameters.Add("@emisor", DbType.String).Value = EmisorActual
                    ' The offset skips whole pages. With pageIndex 2 the offset is 20, so with 23
                    ' rows the last page lists rows 21 to 23, numbered 1 to 3 on screen.
                    cmd.Parameters.Add("@ofs", DbType.Int32).Value = pageIndex * pageSize
                    cmd.Parameters.Add("@lim", DbType.Int32).Value = pageSize

                    Using rdr = cmd.ExecuteReader()
                        ' The on-screen number restarts at 1 on each page and equals the position
                        ' in facturas plus one, which is what numeric input indexes.
                        Dim i = 1

                        While rdr.Read()
                            Dim f As New RegistroFacturacionNuevaAlta With {
                            .Id = rdr.GetGuid(0),
                            .IDEmisorFactura = rdr.GetString(1),
                            .NumSerieFactura = rdr.GetString(2),
                            .FechaExpedicionFactura = rdr.GetDateTime(3),
                            .NombreRazonEmisor = rdr.GetString(4),
                            .CuotaTotal = GetDec(rdr, 5),
                            .ImporteTotal = GetDec(rdr, 6),
                            .IdSistemaInformatico = GetNullableString(rdr, 8),
                            .VersionSistema = GetNullableString(rdr, 9),
                            .DescripcionOperacion = GetNullableString(rdr, 10),
                            .TipoHuella = GetNullableString(rdr, 11),
                            .HuellaRegistroAnterior = GetNullableString(rdr, 12),
                            .TipoFactura = GetNullableString(rdr, 13)
                        }

                            filas.Add((f, If(rdr.IsDBNull(7), Nothing, rdr.GetGuid(7))))
                            facturas.Add(f)

                            Console.WriteLine()
                            ' Importe is formatted as currency in the current culture,
                            ' right-aligned to width 10.
                            Console.WriteLine($"{i,2}) Serie:{f.NumSerieFactura,-12}  " &
                                          $"Fecha:{f.FechaExpedicionFactura:yyyy-MM-dd}  " &
                                          $"Importe:{f.ImporteTotal,10:C2}  " &
                                          $"ID:{f.Id}")
                            i += 1
                        End While
                    End Using
                End Using

                ' Only the previous record and related invoices are loaded for the whole page;
                ' breakdown and recipients wait until an invoice is picked. For R-type invoices,
                ' the related block prints after the listing.
                For Each tuple In filas
                    If tuple.prevId.HasValue Then
                        CargarRegistroAnterior(conn, tuple.f, tuple.prevId.Value)
                    End If
                    CargarFacturasRelacionadas(conn, tuple.f)
                Next

                Console.WriteLine()
                Console.Write("Comandos: nº | next/> | prev/< | id <guid> | serie <no> | q: ")
                ' ReadLine returns Nothing at end of input. The ?. keeps that as Nothing, which
                ' the next check treats like q.
                Dim input = Console.ReadLine()?.Trim()

                If String.IsNullOrEmpty(input) OrElse input.Equals("q", StringComparison.OrdinalIgnoreCase) Then
                    Return Nothing
                End If

                Dim idx As Integer
                ' Numbers are checked before keyword commands. An out-of-range number, such as 12
                ' on a 10-row page, falls through to the Select and then to BuscarFacturaDirecta,
                ' which rejects a single word, so the page redraws.
                If Integer.TryParse(input, idx) AndAlso idx >= 1 AndAlso idx <= facturas.Count Then
                    Dim sel = facturas(idx - 1)
                    CargarDesglose(conn, sel)
                    CargarDestinatarios(conn, sel)
                    ' CargarFacturasRelacionadas clears its lists before refilling them, so
                    ' loading again here does not duplicate entries. For R-type invoices, it
                    ' prints its block a second time.
                    CargarFacturasRelacionadas(conn, sel)
                    Return sel
                End If

                Select Case input.ToLowerInvariant()
                    Case "next", ">", "n"
                        ' Advances only while another row exists. With 23 rows, page 0 moves to 1
                        ' (10 < 23) and 1 moves to 2 (20 < 23), but at page 2 the test is 30 < 23,
                        ' so the page stays.
                        If (pageIndex + 1) * pageSize < totalFacturas Then pageIndex += 1

                    Case "prev", "<", "p"
                        ' Page 0 is the floor; "prev" there keeps showing the first page.
                        If pageIndex > 0 Then pageIndex -= 1

                    Case Else
                        ' Any other input is tried as "id <guid>" or "serie <no>".
                        ' BuscarFacturaDirecta already prints the invoice and loads its breakdown,
                        ' so this CargarDesglose replaces those lines with the same rows.
                        Dim fac = BuscarFacturaDirecta(conn, input)
                        If fac IsNot Nothing Then
                            CargarDesglose(conn, fac)
                            Return fac
                        End If
                End Select
            End While
        End Using

        Return Nothing
    End Function

    ''' <summary>
    ''' Imprime por consola un resumen detallado de la factura, incluyendo desglose y referencias.
    ''' </summary>
    Private Shared Sub PrintFactura(f As RegistroFacturacionNuevaAlta)

        ' ───────────── CABECERA ─────────────
        Console.WriteLine(
        vbCrLf &
        "┌─[ CABECERA ]────────────────────────────────────────────────────────")

        ' Header fields print as stored; a Nothing string such as DescripcionOperacion
        ' interpolates as empty text.
        Console.WriteLine($"│   ID:                 {f.Id}")
        Console.WriteLine($"│   Serie / Nº:         {f.NumSerieFactura}")
        Console.WriteLine($"│   Fecha expedición:   {f.FechaExpedicionFactura:yyyy-MM-dd}")
        Console.WriteLine($"│   Emisor (NIF / Raz): {f.IDEmisorFactura}  —  {f.NombreRazonEmisor}")
        Console.WriteLine($"│   Descripción:        {f.DescripcionOperacion}")
        ' Amounts use currency format in the current culture.
        Console.WriteLine($"│   Cuota total:        {f.CuotaTotal:C2}")
        Console.WriteLine($"│   Importe total:      {f.ImporteTotal:C2}")
        Console.WriteLine($"│   Tipo Factura:       {f.TipoFactura}")
        Console.WriteLine($"│   Tipo huella:        {f.TipoHuella}")
        Console.WriteLine("└────────────────────────────────────────────────────────────────────")

        ' ─────────────  REGISTRO ANTERIOR  ─────────────
        Dim rb As UltimaFacturaRef
        ' RegistroAnterior is set only by CargarRegistroAnterior. When it is absent, this section
        ' is omitted entirely, whereas every other section always prints its frame.
        rb = f.RegistroAnterior
        If rb IsNot Nothing Then
            Console.WriteLine(
     "┌─[ REGISTRO ANTERIOR ]──────────────────────────────────────────────")
            Console.WriteLine($"│   Serie / Nº:  {rb.NumSerieFactura}")
            Console.WriteLine($"│   Fecha:       {rb.FechaExpedicionFactura:yyyy-MM-dd}")
            Console.WriteLine($"│   Emisor:      {rb.IDEmisorFactura}")
            Console.WriteLine("└────────────────────────────────────────────────────────────────────")
        End If

        ' ─────────────  DESGLOSE  ─────────────
        Console.WriteLine(
        "┌─[ DESGLOSE IVA ]───────────────────────────────────────────────────")
        Console.WriteLine(
        "│ Rég | Cal | % |     Base     |   Cuota")

        ' Rows print in the order the breakdown query returned them. The rate column is width 2,
        ' so a value like 21 fits, and wider values push the later columns right.
        For Each de In f.DetalleDesglose
            Console.WriteLine(
            $"│ {de.ClaveRegimen,-3} | {de.CalificacionOperacion,-3} | {de.TipoImpositivo,2} | " &
            $"{de.BaseImponibleOimporteNoSujeto,11:N2} | {de.CuotaRepercutida,9:N2}")
        Next
        Console.WriteLine("└────────────────────────────────────────────────────────────────────")

        ' ───────────── SISTEMA INFORMÁTICO ─────────────
        Console.WriteLine(
        "┌─[ SISTEMA INFORMÁTICO ]───────────────────────────────────────────")
        ' These three fields are filled only by CargarDesglose, which BuscarFacturaDirecta calls
        ' before printing.
        Console.WriteLine($"│ Razón social SIF: {f.NombreRazonSIF}")
        Console.WriteLine($"│ NIF SIF:          {f.NIFSIF}")
        Console.WriteLine($"│ Sistema:          {f.NombreSistemaInformatico}  (ID={f.IdSistemaInformatico}, v{f.VersionSistema})")

        Console.WriteLine("└────────────────────────────────────────────────────────────────────" & vbCrLf)

        'Facturas relacionadas

        ' ───────────── RECTIFICADAS ─────────────
        Console.WriteLine("┌─[ FACTURAS RECTIFICADAS ]────────────────────────────")
        ' These lists are refilled only by CargarFacturasRelacionadas for R-type invoices; for
        ' other types, the frames print whatever the lists already hold.
        For Each r In f.FacturasRectificadas
            Console.WriteLine($"│  {r.NumSerieFactura,-15}  {r.FechaExpedicionFactura:yyyy-MM-dd}")
        Next
        Console.WriteLine("└─────────────────────────────────────────────────────")

        ' ───────────── SUSTITUIDAS ─────────────
        Console.WriteLine("┌─[ FACTURAS SUSTITUIDAS ]────────────────────────────")
        For Each s In f.FacturasSustituidas
            Console.WriteLine($"│  {s.NumSerieFactura,-15}  {s.FechaExpedicionFactura:yyyy-MM-dd}")
        Next
        Console.WriteLine("└─────────────────────────────────────────────────────")

    End Sub

    ''' <summary>
    ''' Recupera las facturas relacionadas (rectificadas o sustituidas) y las vuelca en listas dentro de la factura.
    ''' </summary>
    Private Shared Sub CargarFacturasRelacionadas(conn As SQLiteConnection, f As RegistroFacturacionNuevaAlta)

        ' Solo tiene sentido si la factura origen es R*
        If String.IsNullOrEmpty(f.TipoFactura) OrElse
       Not f.TipoFactura.Contains("R") Then Exit Sub

        ' The lists are cleared only after the R check, which is case-sensitive and accepts any
        ' code containing "R". A non-R invoice keeps its previous contents, while repeated calls
        ' for an R invoice replace rather than accumulate.
        f.FacturasRectificadas.Clear()
        f.FacturasSustituidas.Clear()

        ' The related record is joined on series number and this invoice's emitter. One reference
        ' can yield several rows if the emitter has that number more than once.
        Using cmd As New SQLiteCommand("
SELECT  registro_facturacion.id_emisor_factura,
        registro_facturacion.num_serie_factura,
        registro_facturacion.fecha_expedicion,
        registro_factura_ref.relacion
FROM    registro_factura_ref
JOIN    factura_ref
      ON factura_ref.id = registro_factura_ref.factura_ref_id
JOIN    registro_facturacion
      ON registro_facturacion.num_serie_factura = factura_ref.num_serie_factura
     AND registro_facturacion.id_emisor_factura = @emisor
WHERE   registro_factura_ref.registro_id = @id;", conn)

            ' Ids are compared as text in the hyphenated "D" form, the same form every id
            ' parameter in this class uses.
            cmd.Parameters.Add("@id", DbType.String).Value = f.Id.Value.ToString("D")
            ' The join uses the invoice's own emitter rather than EmisorActual.
            cmd.Parameters.Add("@emisor", DbType.String).Value = f.IDEmisorFactura

            Using rdr = cmd.ExecuteReader()
                While rdr.Read()

                    Dim r As New UltimaFacturaRef With {
                    .IDEmisorFactura = rdr.GetString(0),
                    .NumSerieFactura = rdr.GetString(1),
                    .FechaExpedicionFactura = rdr.GetDateTime(2)
                }

                    ' The relation text is uppercased, so "rectificada" and "Rectificada" both
                    ' match. Any other relation value is read but dropped.
                    Dim tipoRel = rdr.GetString(3).ToUpperInvariant()
                    Select Case tipoRel
                        Case "RECTIFICADA"
                            f.FacturasRectificadas.Add(r)
                        Case "SUSTITUIDA"
                            f.FacturasSustituidas.Add(r)
                    End Select

                End While
            End Using
        End Using

        ' Si al menos hay una relación, imprime; si no, comunica la ausencia
        If f.FacturasRectificadas.Any OrElse f.FacturasSustituidas.Any Then
            ' Printing happens inside the loader itself, so every caller that loads relations for
            ' an R invoice writes this block, batch methods included.
            Console.WriteLine()
            Console.WriteLine("┌─[ FACTURAS RELACIONADAS ]────────────────────────────")

            If f.FacturasRectificadas.Any Then
                Console.WriteLine("│ Rectificadas:")
                For Each r In f.FacturasRectificadas
                    Console.WriteLine($"│   {r.NumSerieFactura,-20} {r.FechaExpedicionFactura:yyyy-MM-dd}")
                Next
            End If

            If f.FacturasSustituidas.Any Then
                Console.WriteLine("│ Sustituidas:")
                For Each s In f.FacturasSustituidas
                    Console.WriteLine($"│   {s.NumSerieFactura,-20} {s.FechaExpedicionFactura:yyyy-MM-dd}")
                Next
            End If

            Console.WriteLine("└──────────────────────────────────────────────────────")
        Else
            Console.WriteLine("- No se han encontrado facturas rectificadas ni sustituidas.")
        End If

    End Sub


    ''' <summary>
    ''' Lee de forma segura una columna que permite NULL.
    ''' </summary>
    Private Shared Function GetNullableString(r As IDataRecord, idx As Integer) As String
        ' Returns Nothing rather than an empty string for NULL, so callers can tell a missing
        ' value from a blank one.
        Return If(r.IsDBNull(idx), Nothing, r.GetString(idx))
    End Function

    ''' <summary>
    ''' Lee una columna DECIMAL/Float (NULL se devuelve como 0)
    ''' sin que se rompa si está registrada como texto.
    ''' </summary>
    Private Shared Function GetDec(r As IDataRecord, idx As Integer) As Decimal
        ' NULL reads as 0, so a missing amount looks the same as a zero amount.
        If r.IsDBNull(idx) Then Return 0D

        ' The branch follows the .NET type the provider reports for the column; values stored as
        ' text fall to the Else branch.
        Select Case r.GetFieldType(idx)
            Case GetType(Decimal) : Return r.GetDecimal(idx)
            Case GetType(Double) : Return CDec(r.GetDouble(idx))
            Case Else                    ' texto o cualquier otro tipo
                ' Text is parsed with the invariant culture, so "12.50" becomes 12.5 whatever the
                ' machine locale. Passing through Double means digits beyond Double precision are
                ' rounded before CDec.
                Return CDec(Convert.ToDouble(r.GetValue(idx),
                                         Globalization.CultureInfo.InvariantCulture))
        End Select
    End Function

    ''' <summary>
    ''' Busca una factura por ID o número de serie, en función del comando compuesto.
    ''' </summary>
    Private Shared Function BuscarFacturaDirecta(conn As SQLiteConnection, entrada As String) As RegistroFacturacionNuevaAlta
        ' Splits once, at the first space, into a keyword and the rest. "serie A 17" gives "serie"
        ' and "A 17", while a lone word yields one part and the method returns Nothing.
        Dim partes = entrada.Split(New Char() {" "c}, 2, StringSplitOptions.RemoveEmptyEntries)
        If partes.Length <> 2 Then Return Nothing

        ' The keyword is lowercased, so "ID" or "Serie" also work; the value keeps its case.
        Dim clave = partes(0).ToLowerInvariant()
        Dim valor = partes(1).Trim()

        '— construimos WHERE y parámetro ejecutable —
        Dim where As String
        Dim p As SQLiteParameter

        Select Case clave
            Case "id"
                Dim gid As Guid
                ' An unparsable GUID ends the search with Nothing rather than an exception. A
                ' parsed one is re-emitted in "D" form, so braces or upper case in the input are
                ' normalised to the form the other id parameters use.
                If Not Guid.TryParse(valor, gid) Then Return Nothing
                where = "AND id = @val"
                p = New SQLiteParameter("@val", DbType.String) With {.Value = gid.ToString("D")}

            Case "serie"
                where = "AND num_serie_factura = @val"
                p = New SQLiteParameter("@val", DbType.String) With {.Value = valor}

            Case Else
                Return Nothing
        End Select

        '— lectura del registro —
        Dim rec As RegistroFacturacionNuevaAlta = Nothing
        Dim prevId As System.Guid? = Nothing

        ' Only one of two fixed fragments is spliced into the SQL, and the user's value travels
        ' only in @val. With no ORDER BY, LIMIT 1 returns whichever matching row SQLite yields
        ' first when a series number repeats.
        Using cmd As New SQLiteCommand(
        $"
SELECT id,id_emisor_factura,num_serie_factura,fecha_expedicion,
       nombre_razon_emisor,cuota_total,importe_total,registro_anterior_id,
       id_sistema_informatico,version_sistema,descripcion_operacion,tipo_huella,
       huella_registro_anterior,tipo_factura
FROM   registro_facturacion
WHERE  id_emisor_factura = @emisor {where}
LIMIT  1;", conn)

            cmd.Parameters.Add("@emisor", DbType.String).Value = EmisorActual
            cmd.Parameters.Add(p)

            Using rdr = cmd.ExecuteReader()

                ' Returning inside the Using blocks still disposes the reader and the command.
                If Not rdr.Read() Then Return Nothing

                rec = New RegistroFacturacionNuevaAlta With {
                .Id = rdr.GetGuid(0),
                .IDEmisorFactura = rdr.GetString(1),
                .NumSerieFactura = rdr.GetString(2),
                .FechaExpedicionFactura = rdr.GetDateTime(3),
                .NombreRazonEmisor = rdr.GetString(4),
                .CuotaTotal = GetDec(rdr, 5),
                .ImporteTotal = GetDec(rdr, 6),
                .IdSistemaInformatico = GetNullableString(rdr, 8),
                .VersionSistema = GetNullableString(rdr, 9),
                .DescripcionOperacion = GetNullableString(rdr, 10),
                .TipoHuella = GetNullableString(rdr, 11),
                .HuellaRegistroAnterior = GetNullableString(rdr, 12),
                .TipoFactura = GetNullableString(rdr, 13)
            }

                ' Here a NULL previous id leaves prevId unset, so CargarRegistroAnterior runs only
                ' when the column holds a value.
                If Not rdr.IsDBNull(7) Then prevId = rdr.GetGuid(7)
            End Using
        End Using

        ' -- complemento --
        If prevId.HasValue Then
            CargarRegistroAnterior(conn, rec, prevId.Value)
        End If

        CargarDesglose(conn, rec)
        CargarDestinatarios(conn, rec)
        CargarFacturasRelacionadas(conn, rec)

        PrintFactura(rec)
        Return rec
    End Function

    ''' <summary>
    ''' Carga el desglose de líneas IVA y la información del SIF asociados a la factura.
    ''' </summary>
    Private Shared Function CargarDesglose(conn As SQLiteConnection, f As RegistroFacturacionNuevaAlta) As RegistroFacturacionNuevaAlta

        ' Clearing first means repeated calls, such as the ones from the pager, replace the lines
        ' rather than append them.
        f.DetalleDesglose.Clear()

        Using cmd As New SQLiteCommand("
SELECT clave_regimen,
       calificacion_operacion,
       tipo_impositivo,
       base_imponible,
       cuota_repercutida
FROM   desglose_factura
WHERE  registro_id = @id;", conn)

            ' registro_id is matched as hyphenated text.
            cmd.Parameters.Add("@id", DbType.String).Value = f.Id.Value.ToString("D")

            Using rdr = cmd.ExecuteReader()
                While rdr.Read()
                    f.DetalleDesglose.Add(
                    New DesgloseFactura With {
                    .ClaveRegimen = rdr.GetString(0),
                    .CalificacionOperacion = rdr.GetString(1),
                    .TipoImpositivo = GetDec(rdr, 2),
                    .BaseImponibleOimporteNoSujeto = GetDec(rdr, 3),
                    .CuotaRepercutida = GetDec(rdr, 4)
                }
                )
                End While
            End Using
        End Using

        ' -- información del SIF --
        Dim sif = utils.SIFData()
        f.NombreRazonSIF = sif.Item1
        f.NIFSIF = sif.Item2
        f.NombreSistemaInformatico = sif.Item3

        ' Returns the same instance it received; callers in this class ignore the result.
        Return f
    End Function


    ''' <summary>
    ''' Carga la factura anterior asociada al registro actual.
    ''' </summary>
    Private Shared Sub CargarRegistroAnterior(conn As SQLiteConnection,
                                          ByRef f As RegistroFacturacionNuevaAlta,
                                          guidPrev As Guid)
        ' Finds the previous record by id alone, with no emitter filter. When no row matches,
        ' RegistroAnterior is left as it was.
        Using cmd As New SQLiteCommand("
SELECT id_emisor_factura,
       num_serie_factura,
       fecha_expedicion
FROM   registro_facturacion
WHERE  id = @id;", conn)

            cmd.Parameters.Add("@id", DbType.String).Value = guidPrev.ToString("D")

            Using rdr = cmd.ExecuteReader()
                If rdr.Read() Then
                    ' f is passed ByRef, but only its property is assigned, so the caller's
                    ' variable is never replaced.
                    f.RegistroAnterior = New UltimaFacturaRef With {
                    .IDEmisorFactura = rdr.GetString(0),
                    .NumSerieFactura = rdr.GetString(1),
                    .FechaExpedicionFactura = rdr.GetDateTime(2)
                }
                End If
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Recupera la lista de destinatarios de la factura
    ''' (tabla “destinatario” – hija de registro_facturacion)
    ''' y la deja cargada en f.Destinatarios.
    ''' </summary>
    ''' <param name="conn">Conexión SQLite ya abierta.</param>
    ''' <param name="f">Factura objetivo.</param>
    Private Shared Sub CargarDestinatarios(conn As SQLiteConnection, f As RegistroFacturacionNuevaAlta)
        ' Por si ya estuviera cargado
        If f.Destinatarios Is Nothing Then
            f.Destinatarios = New List(Of Destinatario)()
        End If
        ' The list is created if missing and then cleared, so a second call replaces the
        ' recipients rather than appending them.
        f.Destinatarios.Clear()

        Using cmd As New SQLiteCommand("
SELECT nombre_razon,
       nif,
       tipo_documento,
       codigo_pais,
       id_otro
FROM   destinatario
WHERE  registro_id = @id;", conn)

            cmd.Parameters.Add("@id", DbType.String).Value =
            f.Id.Value.ToString("D")

            Using rdr = cmd.ExecuteReader()
                While rdr.Read()
                    ' nombre_razon is read without a NULL check, while the other four columns map
                    ' NULL to Nothing.
                    f.Destinatarios.Add(
                    New Destinatario With {
                    .NombreRazon = rdr.GetString(0),
                    .NIF = If(rdr.IsDBNull(1), Nothing, rdr.GetString(1)),
                    .TipoDocumento = If(rdr.IsDBNull(2), Nothing, rdr.GetString(2)),
                    .CodigoPais = If(rdr.IsDBNull(3), Nothing, rdr.GetString(3)),
                    .IDOtro = If(rdr.IsDBNull(4), Nothing, rdr.GetString(4))
                })
                End While
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Devuelve el nif del emisor actual (el de la primera factura)
    ''' </summary>
    Public Shared ReadOnly Property EmisorActual As String
        Get
            ' ¿Ya está cacheado?
            If Not String.IsNullOrEmpty(_emisorActual) Then
                ' A cached value is returned without touching the database; only a non-empty value
                ' counts as cached.
                Return _emisorActual
            End If

            Try
                Using conn As New SQLiteConnection(ConnStr)
                    conn.Open()
                    ' The emitter comes from the earliest row by rowid. With several emitters in
                    ' the table, every header query in this class is scoped to that first one.
                    Using cmd As New SQLiteCommand("
SELECT id_emisor_factura
FROM   registro_facturacion
ORDER  BY rowid
LIMIT  1;", conn)
                        Dim raw = cmd.ExecuteScalar()
                        ' On an empty table, ExecuteScalar gives Nothing. The field stays unset,
                        ' and the next access queries again.
                        If raw IsNot Nothing AndAlso raw IsNot DBNull.Value Then
                            _emisorActual =
                            CStr(raw)
                            Return _emisorActual
                        End If
                    End Using
                End Using
            Catch ex As Exception
                ' Failures are reported to the console and swallowed. The getter then returns the
                ' unset field, and callers go on using that value as the emitter filter.
                Console.WriteLine("[WARN] No se ha podido obtener EmisorActual desde registro_facturacion: " & ex.Message)
            End Try

            ' Reached after a failure or when no emitter row was found.
            Return _emisorActual
        End Get
    End Property

End Class
