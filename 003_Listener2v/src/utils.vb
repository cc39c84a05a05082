' Shared helpers for the invoicing client. One asks an NTP server for the current time. GenHuella
' builds the chained SHA-256 fingerprint of an alta record from a fixed key=value string.
' MakeXMLFile has VeriFactuComposerAlta10 build the document, saves it and logs each recipient.
' TextBoxWriter is a TextWriter that appends its output to a WinForms TextBox, moving the call
' onto the control's UI thread when needed.
Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.Xml.Serialization
Imports System.Text
Imports System.Security.Cryptography
Imports System.Globalization

Public Class utils
    '----------------------------------------------
    ' HORA DE RED
    '----------------------------------------------
    Public Shared Function GetNetworkTime() As DateTime
        Dim ntpData(47) As Byte
        ' 0x1B is 00 011 011 in binary: leap indicator 0, version 3 and mode 3, which marks a
        ' client request. The remaining 47 bytes stay zero.
        ntpData(0) = &H1B '0x1B para petición estándar
        Dim addresses = Dns.GetHostEntry("time.windows.com").AddressList
        Dim ipEndPoint As New IPEndPoint(addresses(0), 123)
        Dim seconds As ULong, fraction As ULong

        Using socket As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            socket.Connect(ipEndPoint)
            ' If no reply arrives within 3000 ms, Receive throws a SocketException, and that
            ' exception reaches the caller.
            socket.ReceiveTimeout = 3000
            socket.Send(ntpData)
            socket.Receive(ntpData)
        End Using

        ' Bytes 40 to 43 are the big-endian whole seconds of the server's transmit timestamp,
        ' counted from 1900.
        seconds = CULng(ntpData(40)) << 24 Or
              CULng(ntpData(41)) << 16 Or
              CULng(ntpData(42)) << 8 Or
              CULng(ntpData(43))

        fraction = CULng(ntpData(44)) << 24 Or
               CULng(ntpData(45)) << 16 Or
               CULng(ntpData(46)) << 8 Or
               CULng(ntpData(47))

        ' The fraction is measured in units of 1/2^32 of a second. For example, 0x80000000 gives
        ' 500 ms.
        Dim milliseconds As ULong = (seconds * 1000UL) + ((fraction * 1000UL) \ &H100000000UL)
        ' This DateTime has Kind Unspecified, so ToLocalTime treats it as UTC when it converts.
        Dim networkTime As DateTime = New DateTime(1900, 1, 1).AddMilliseconds(CDbl(milliseconds))
        Return networkTime.ToLocalTime()
    End Function


    Public Shared Function GenHuella(alta As RegistroFacturacionNuevaAlta) As String
        ' A null fingerprint and one made of 64 zeros both become an empty Huella, which marks a
        ' record with no predecessor.
        Dim huellaAnterior As String = If(alta.HuellaRegistroAnterior, String.Empty).Trim().ToUpperInvariant()
        If huellaAnterior = New String("0"c, 64) Then huellaAnterior = String.Empty

        ' Field order and formats are part of the hash input. For example, an amount of 12.5
        ' becomes "12.50", and zzz adds an offset such as "+01:00". Any change here produces a
        ' different fingerprint.
        Dim computeStr As String =
            $"IDEmisorFactura={alta.IDEmisorFactura}" &
             $"&NumSerieFactura={alta.NumSerieFactura}" &
             $"&FechaExpedicionFactura={alta.FechaExpedicionFactura.ToString("dd-MM-yyyy")}" &
             $"&TipoFactura={alta.TipoFactura}" &
             $"&CuotaTotal={alta.CuotaTotal.ToString("F2", CultureInfo.InvariantCulture)}" &
             $"&ImporteTotal={alta.ImporteTotal.ToString("F2", CultureInfo.InvariantCulture)}" &
             $"&Huella={huellaAnterior}" &
             $"&FechaHoraHusoGenRegistro={alta.FechaHoraGenRegistro.ToString("yyyy-MM-dd'T'HH:mm:sszzz", CultureInfo.InvariantCulture)}"

        Dim resultStr As String = ComputeSha256Hash(computeStr).ToUpperInvariant()
        Console.WriteLine("computeStr")
        Console.WriteLine(computeStr) : Console.WriteLine("Hello") : Console.WriteLine("Hello")
        Return resultStr
    End Function

    Public Shared Function ComputeSha256Hash(rawData As String) As String
        Using sha256Hash = SHA256.Create()
            Dim bytes As Byte() = sha256Hash.ComputeHash(Encoding.UTF8.GetBytes(rawData))
            Dim builder As New StringBuilder()
            For Each b In bytes
                ' "x2" writes each byte as two lowercase hex digits, so 32 bytes give 64
                ' characters.
                builder.Append(b.ToString("x2"))
            Next
            Return builder.ToString()
        End Using
    End Function

    Public Shared Function MakeXMLFile(alta As RegistroFacturacionNuevaAlta) As Xml.XmlDocument
        Dim xml = VeriFactuComposerAlta10.BuildDocumentoAlta(alta)


        ' The path is relative to the current directory, and each call overwrites the same file.
        Dim filePath As String = "RegistroFacturacionNuevaAlta_Aleatorio.xml"

        ' Guardar archivo
        xml.Save(filePath)

        Console.WriteLine($"✅ XML generado correctamente: {filePath}")
        Console.WriteLine($"Destinatarios generados:")
        For Each d In alta.Destinatarios
            ' A recipient with a NIF is logged by NIF; any other recipient is logged by IDOtro,
            ' document type and country.
            If Not String.IsNullOrEmpty(d.NIF) Then
                Console.WriteLine($" • {d.NombreRazon} – NIF: {d.NIF}")
            Else
                Console.WriteLine($" • {d.NombreRazon} – IDOtro: {d.IDOtro} (Tipo: {d.TipoDocumento}, País: {d.CodigoPais})")
            End If
        Next
        Return xml
    End Function

    Public Shared Function SIFData() As (Name As String, Nif As String, SystemName As String)
        Return ("SIFDEMO", "B00000000", "DEMOSenderNR")
    End Function

    Public Class TextBoxWriter
        Inherits TextWriter

        Private ReadOnly _box As TextBox
        Private ReadOnly _enc As Encoding

        Public Sub New(box As TextBox, Optional enc As Encoding = Nothing)
            _box = box
            ' If no encoding is passed, UTF-8 is used.
            _enc = If(enc, Encoding.UTF8)
        End Sub

        Public Overrides ReadOnly Property Encoding As Encoding
            Get
                Return _enc
            End Get
        End Property

        Public Overrides Sub Write(value As String)
            AppendText(value)
        End Sub

        Public Overrides Sub WriteLine(value As String)
            AppendText(value & Environment.NewLine)
        End Sub

        Private Sub AppendText(txt As String)
            ' Text written after the box starts disposing is dropped without error.
            If _box.IsDisposed OrElse _box.Disposing Then Return
            If _box.InvokeRequired Then
                ' BeginInvoke queues the append on the UI thread and returns without waiting for
                ' it.
                _box.BeginInvoke(New MethodInvoker(Sub() _box.AppendText(txt)))
            Else
                _box.AppendText(txt)
            End If
        End Sub
    End Class

End Class
