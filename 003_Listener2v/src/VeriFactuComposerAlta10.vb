Imports System.Globalization
Imports System.Xml

Public Module VeriFactuComposerAlta10

    Private Const NS_SUM As String = "https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat/tike/cont/ws/SuministroLR.xsd"
    Private Const NS_INF As String = "https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat/tike/cont/ws/SuministroInformacion.xsd"
    Private Const NS_SOAP As String = "http://schemas.xmlsoap.org/soap/envelope/"

    ''' <summary>
    ''' Builds one SOAP envelope with a single RegistroFactura and an empty Header. It changes d:
    ''' TipoFactura is replaced by the emitted type and Huella by the new fingerprint.
    ''' </summary>
    Public Function BuildDocumentoAlta(d As RegistroFacturacionNuevaAlta) As XmlDocument

        Dim doc As New XmlDocument()
        Dim soap As XmlElement = doc.CreateElement("soapenv", "Envelope", NS_SOAP)
        ' These declarations on the root let every descendant serialize with the soapenv/sum/sum1
        ' prefixes instead of redeclaring namespaces.
        soap.SetAttribute("xmlns:soapenv", NS_SOAP)
        soap.SetAttribute("xmlns:sum", NS_SUM)
        soap.SetAttribute("xmlns:sum1", NS_INF)
        doc.AppendChild(soap)

        Dim header As XmlElement = doc.CreateElement("soapenv", "Header", NS_SOAP)
        soap.AppendChild(header)

        Dim body As XmlElement = doc.CreateElement("soapenv", "Body", NS_SOAP)
        soap.AppendChild(body)

        Dim reg As XmlElement = doc.CreateElement("sum", "RegFactuSistemaFacturacion", NS_SUM)
        body.AppendChild(reg)

        Dim cab As XmlElement = doc.CreateElement("sum", "Cabecera", NS_SUM)
        reg.AppendChild(cab)

        Dim obligado As XmlElement = doc.CreateElement("sum1", "ObligadoEmision", NS_INF)
        cab.AppendChild(obligado)
        AddTxt(doc, obligado, "sum1:NombreRazon", NS_INF, d.NombreRazonEmisor)
        AddTxt(doc, obligado, "sum1:NIF", NS_INF, d.IDEmisorFactura)


        Dim regAlta As XmlElement = doc.CreateElement("sum", "RegistroFactura", NS_SUM)
        reg.AppendChild(regAlta)

        BuildRegistroAlta(doc, regAlta, d)

        Return doc

    End Function

    Private Sub BuildRegistroAlta(doc As XmlDocument, parent As XmlElement, d As RegistroFacturacionNuevaAlta)

        Dim ra As XmlElement = doc.CreateElement("sum1", "RegistroAlta", NS_INF)
        parent.AppendChild(ra)
        AddTxt(doc, ra, "sum1:IDVersion", NS_INF, "1.0")

        Dim idf As XmlElement = doc.CreateElement("sum1", "IDFactura", NS_INF)
        ra.AppendChild(idf)
        AddTxt(doc, idf, "sum1:IDEmisorFactura", NS_INF, d.IDEmisorFactura)
        AddTxt(doc, idf, "sum1:NumSerieFactura", NS_INF, d.NumSerieFactura)
        AddTxt(doc, idf, "sum1:FechaExpedicionFactura", NS_INF,
               d.FechaExpedicionFactura.ToString("dd-MM-yyyy"))

        AddTxt(doc, ra, "sum1:NombreRazonEmisor", NS_INF, d.NombreRazonEmisor)

        ' --- Subsanacion -------------------------------------------------------
        AddTxt(doc, ra, "sum1:Subsanacion", NS_INF, d.Subsanacion)

        ' ============================================================
        ' VERIFACTU — REGLAS COMUNES DE VALIDACIÓN TipoFactura/Destinatarios
        '
        ' REGLA COMÚN 8 ("Tipos de factura"):
        '   "El tipo de factura F2 (Simplificada o ticket) no permite
        '    incluir desglose de Destinatarios: el campo
        '    <Destinatarios> en la información del <RegistroFactura>
        '    para este tipo de factura no podrá ser informado."
        '
        ' DECISIÓN IMPLEMENTATIVA:
        '   El campo "Tipo factura" del Excel puede venir con valores
        '   erróneos para facturas simplificadas o completas.
        '   Se fuerza el tipo coherente con los destinatarios antes de emitir
        '   el XML, y se actualiza d.TipoFactura para que el Excel de respuesta
        '   exporte el valor real emitido a la AEAT.
        ' ============================================================
        Dim tipoFacturaEmitir As String = d.TipoFactura
        ' Nothing here means the element is not emitted.
        Dim facturaSimplificadaArt72_73 As String = Nothing   ' Opcional — Campo No Aplica
        Dim facturaSinIdentifDestinatario As String = Nothing ' Opcional — Campo No Aplica

        ' R5 keeps the type given in the input, and both flags stay Nothing.
        If tipoFacturaEmitir <> "R5" Then
            If tipoFacturaEmitir = "F1" Then
                ' F1 sin destinatario identificado → degradar a F2 simplificada
                Dim sinDestinatarioIdentificado = d.Destinatarios _
                        .All(Function(c) String.IsNullOrEmpty(c.NIF) AndAlso
                                       String.IsNullOrEmpty(c.IDOtro))
                ' This is True when every recipient lacks both NIF and IDOtro, and also when the
                ' list is empty, so an F1 with no recipients becomes F2.
                If sinDestinatarioIdentificado Then
                    tipoFacturaEmitir = "F2"
                    facturaSimplificadaArt72_73 = "N"
                    facturaSinIdentifDestinatario = "S"
                End If
            End If
            ' This check runs after the F1 block above. Recipients that all lack identifiers
            ' count as none, so an F1 downgraded there, or composed again as F2, stays F2.
            If tipoFacturaEmitir = "F2" AndAlso Not d.Destinatarios _
                    .All(Function(c) String.IsNullOrEmpty(c.NIF) AndAlso String.IsNullOrEmpty(c.IDOtro)) Then
                ' Excel dice "F2 simplif." pero trae destinatarios
                '   → ascender a F1 (no cabe simplificada con destinatario).
                tipoFacturaEmitir = "F1"
                facturaSimplificadaArt72_73 = "S"
                facturaSinIdentifDestinatario = "N"
            End If
        End If

        ' Propagar el tipo efectivo al objeto de negocio para que el Excel de
        ' respuesta (XMLServer2v.vb) exporte el valor que se emitió realmente.
        d.TipoFactura = tipoFacturaEmitir
        AddTxt(doc, ra, "sum1:TipoFactura", NS_INF, tipoFacturaEmitir)

        ' --- Rectificativas (R1-R5) -------------------------------------------
        If d.FacturasRectificadas.Count > 0 Then
            ' The TipoRectificativa element goes straight onto ra, so element order in the output
            ' follows call order. Keep these calls between TipoFactura and DescripcionOperacion.
            BuildRelacionadas(doc, ra, "FacturasRectificadas", d.FacturasRectificadas)
        End If

        ' --- Sustituidas (F3) -------------------------------------------------
        If d.FacturasSustituidas.Count > 0 Then
            BuildRelacionadas(doc, ra, "FacturasSustituidas", d.FacturasSustituidas)
        End If

        ' --- Descripción operación --------------------------------------------
        AddTxt(doc, ra, "sum1:DescripcionOperacion", NS_INF, d.DescripcionOperacion)

        ' --- Factura simplificada / sin identificación del destinatario -------
        '     Sólo se emiten cuando están informados.
        If Not String.IsNullOrEmpty(facturaSimplificadaArt72_73) Then
            ' These flags are set only when the type was adjusted above, so an unchanged F1 or F2
            ' omits both elements.
            AddTxt(doc, ra, "sum1:FacturaSimplificadaArt7273", NS_INF, facturaSimplificadaArt72_73)
        End If
        If Not String.IsNullOrEmpty(facturaSinIdentifDestinatario) Then
            AddTxt(doc, ra, "sum1:FacturaSinIdentifDestinatarioArt61d", NS_INF, facturaSinIdentifDestinatario)
        End If

        ' --- Destinatarios (no se informan en F2) ------------------------------
        If d.Destinatarios.Count > 0 AndAlso tipoFacturaEmitir <> "F2" Then
            Dim dsts As XmlElement = doc.CreateElement("sum1", "Destinatarios", NS_INF)
            ra.AppendChild(dsts)

            For Each ctr As Destinatario In d.Destinatarios
                Dim ddst As XmlElement = doc.CreateElement("sum1", "IDDestinatario", NS_INF)
                dsts.AppendChild(ddst)
                AddTxt(doc, ddst, "sum1:NombreRazon", NS_INF, ctr.NombreRazon)

                ' NIF wins over IDOtro. A recipient with neither is written with NombreRazon only.
                If Not String.IsNullOrEmpty(ctr.NIF) Then
                    AddTxt(doc, ddst, "sum1:NIF", NS_INF, ctr.NIF)
                ElseIf Not String.IsNullOrEmpty(ctr.IDOtro) Then
                    Dim other As XmlElement = doc.CreateElement("sum1", "IDOtro", NS_INF)
                    ddst.AppendChild(other)
                    AddTxt(doc, other, "sum1:CodigoPais", NS_INF, ctr.CodigoPais)
                    AddTxt(doc, other, "sum1:IDType", NS_INF, ctr.TipoDocumento)
                    AddTxt(doc, other, "sum1:ID", NS_INF, ctr.IDOtro)
                End If

            Next
        End If

        ' --- Desglose ---------------------------------------------------------
        If d.DetalleDesglose.Count > 0 Then
            Dim desg As XmlElement = doc.CreateElement("sum1", "Desglose", NS_INF)
            ra.AppendChild(desg)

            For Each dg As DesgloseFactura In d.DetalleDesglose
                Dim det As XmlElement = doc.CreateElement("sum1", "DetalleDesglose", NS_INF)
                desg.AppendChild(det)
                AddTxt(doc, det, "sum1:ClaveRegimen", NS_INF, dg.ClaveRegimen)
                AddTxt(doc, det, "sum1:CalificacionOperacion", NS_INF, dg.CalificacionOperacion)
                ' F0 writes no decimal places, so 21 becomes "21". InvariantCulture keeps a period
                ' as the decimal separator in the F2 amounts below whatever the server's regional
                ' settings, for example 1234.5 becomes "1234.50".
                AddTxt(doc, det, "sum1:TipoImpositivo", NS_INF,
                       dg.TipoImpositivo.ToString("F0", CultureInfo.InvariantCulture))
                AddTxt(doc, det, "sum1:BaseImponibleOimporteNoSujeto", NS_INF,
                       dg.BaseImponibleOimporteNoSujeto.ToString("F2", CultureInfo.InvariantCulture))
                AddTxt(doc, det, "sum1:CuotaRepercutida", NS_INF,
                       dg.CuotaRepercutida.ToString("F2", CultureInfo.InvariantCulture))
            Next
        End If

        ' --- Totales ----------------------------------------------------------
        AddTxt(doc, ra, "sum1:CuotaTotal", NS_INF, d.CuotaTotal.ToString("F2", CultureInfo.InvariantCulture))
        AddTxt(doc, ra, "sum1:ImporteTotal", NS_INF, d.ImporteTotal.ToString("F2", CultureInfo.InvariantCulture))

        ' --- Encadenamiento ---------------------------------------------------
        Dim huellaAnterior As String = (If(d.HuellaRegistroAnterior, String.Empty)).Trim().ToUpperInvariant()
        Dim hash64Cero As String = New String("0"c, 64)

        ' d.RegistroAnterior must not be Nothing. A previous invoice number takes precedence over
        ' the zero fingerprint, so a record carrying a number and 64 zeros is chained with Huella
        ' = 64 zeros, not marked as PrimerRegistro.
        If Not String.IsNullOrEmpty(d.RegistroAnterior.NumSerieFactura) Then
            ' Rama 1: hay registro anterior formal
            Dim enc As XmlElement = doc.CreateElement("sum1", "Encadenamiento", NS_INF)
            ra.AppendChild(enc)
            Dim ra2 As XmlElement = doc.CreateElement("sum1", "RegistroAnterior", NS_INF)
            enc.AppendChild(ra2)
            AddTxt(doc, ra2, "sum1:IDEmisorFactura", NS_INF, d.RegistroAnterior.IDEmisorFactura)
            AddTxt(doc, ra2, "sum1:NumSerieFactura", NS_INF, d.RegistroAnterior.NumSerieFactura)
            AddTxt(doc, ra2, "sum1:FechaExpedicionFactura", NS_INF,
               d.RegistroAnterior.FechaExpedicionFactura.ToString("dd-MM-yyyy"))
            If Not String.IsNullOrEmpty(huellaAnterior) Then
                AddTxt(doc, ra2, "sum1:Huella", NS_INF, huellaAnterior)
            End If

        ElseIf huellaAnterior = hash64Cero Then
            ' Rama 2: registro anterior inexistente y huella anterior a ceros -> Primer Registro
            Dim enc As XmlElement = doc.CreateElement("sum1", "Encadenamiento", NS_INF)
            ra.AppendChild(enc)
            AddTxt(doc, enc, "sum1:PrimerRegistro", NS_INF, "S")

        ElseIf Not String.IsNullOrEmpty(huellaAnterior) Then
            ' Hay huella anterior desde Excel pero sin datos completos del registro.
            ' Se omite Encadenamiento (AEAT no acepta huella huérfana) y se
            ' loguea el incidente para que se corrija en origen.
            Console.WriteLine("[WARN] Encadenamiento omitido — hay huella anterior pero " &
                              "no datos completos del registro anterior.")
        Else
            ' Rama 3: sin registro anterior, sin PrimerRegistro, sin huella -> vacío
            Console.WriteLine("[TRACE] Encadenamiento omitido — sin registro anterior " &
                              "ni huella_registro_anterior.")
        End If

        '-- Sistema informático ------------------------------------------------
        If Not String.IsNullOrEmpty(d.IdSistemaInformatico) Then
            ' Without IdSistemaInformatico the whole SistemaInformatico block is omitted,
            ' including the fixed S value below.
            Dim si As XmlElement = doc.CreateElement("sum1", "SistemaInformatico", NS_INF)
            ra.AppendChild(si)
            AddTxt(doc, si, "sum1:NombreRazon", NS_INF, d.NombreRazonSIF)
            AddTxt(doc, si, "sum1:NIF", NS_INF, d.NIFSIF)
            AddTxt(doc, si, "sum1:NombreSistemaInformatico", NS_INF, d.NombreSistemaInformatico)
            AddTxt(doc, si, "sum1:IdSistemaInformatico", NS_INF, d.IdSistemaInformatico)
            If Not String.IsNullOrEmpty(d.VersionSistema) Then
                AddTxt(doc, si, "sum1:Version", NS_INF, d.VersionSistema)
            End If
            AddTxt(doc, si, "sum1:NumeroInstalacion", NS_INF, d.NumeroInstalacion.ToString())
            AddTxt(doc, si, "sum1:TipoUsoPosibleSoloVerifactu", NS_INF, "S")
            AddTxt(doc, si, "sum1:TipoUsoPosibleMultiOT", NS_INF, CStr(d.TipoUsoPosibleMultiOT))
            AddTxt(doc, si, "sum1:IndicadorMultiplesOT", NS_INF, CStr(d.IndicadorMultiplesOT))
        End If

        ' --- Fecha registro ---------------------------------------------------
        AddTxt(doc, ra, "sum1:FechaHoraHusoGenRegistro", NS_INF,
               d.FechaHoraGenRegistro.ToString("yyyy-MM-dd'T'HH:mm:sszzz"))

        ' --- Tipo de huella ---------------------------------------------------
        AddTxt(doc, ra, "sum1:TipoHuella", NS_INF, d.TipoHuella)

        '-- Generar huella ----------------------------
        ' Stored back on d so the caller can read the fingerprint that was sent.
        d.Huella = utils.GenHuella(d)
        AddTxt(doc, ra, "sum1:Huella", NS_INF, d.Huella)
    End Sub

    Private Sub BuildRelacionadas(doc As XmlDocument, parent As XmlElement,
 groupName As String,
 lst As List(Of UltimaFacturaRef))

        ' A Nothing or empty list writes nothing, not even TipoRectificativa.
        If lst Is Nothing OrElse lst.Count = 0 Then Return

        Dim refTag As String = ""
        ' The element is created before the group name is checked and appended only for
        ' FacturasRectificadas: substituted invoices (F3) carry no TipoRectificativa.
        Dim Elem As XmlElement = doc.CreateElement("sum1", "TipoRectificativa", NS_INF)

        '-- Se añade a continuación de TipoFactura ------------------------------
        If groupName = "FacturasRectificadas" Then
            Elem.InnerText = "I"
            parent.AppendChild(Elem)
            refTag = "IDFacturaRectificada"
        ElseIf groupName = "FacturasSustituidas" Then
            refTag = "IDFacturaSustituida"
        Else
            Return
        End If

        Dim grp As XmlElement = doc.CreateElement("sum1", groupName, NS_INF)
        parent.AppendChild(grp)

        For Each fr As UltimaFacturaRef In lst
            Dim ir As XmlElement = doc.CreateElement("sum1", refTag, NS_INF)
            grp.AppendChild(ir)
            AddTxt(doc, ir, "sum1:IDEmisorFactura", NS_INF, fr.IDEmisorFactura)
            AddTxt(doc, ir, "sum1:NumSerieFactura", NS_INF, fr.NumSerieFactura)
            AddTxt(doc, ir, "sum1:FechaExpedicionFactura", NS_INF,
                   fr.FechaExpedicionFactura.ToString("dd-MM-yyyy"))
        Next
    End Sub

    Private Sub AddTxt(doc As XmlDocument, parent As XmlElement,
 qname As String, ns As String, value As String)

        ' A Nothing or empty value drops the element entirely. This is how optional fields vanish,
        ' and a missing required field also disappears without any error.
        If String.IsNullOrEmpty(value) Then Return
        Dim parts As String() = qname.Split(":"c)
        Dim el As XmlElement
        ' "sum1:NIF" gives prefix sum1 and local name NIF. A name with no colon uses the overload
        ' that takes a qualified name and namespace.
        If parts.Length = 2 Then
            el = doc.CreateElement(parts(0), parts(1), ns)
        Else
            el = doc.CreateElement(parts(0), ns)
        End If
        el.InnerText = value
        parent.AppendChild(el)
    End Sub

End Module
