Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Takes the connections made to it in turn from a script: Nothing drops the connection
''' unanswered, any other entry is the whole HTTP response, sent once the request has been read.
''' </summary>
Public Class ScriptedServer
    Implements IDisposable

    Private ReadOnly _tcp As New TcpListener(IPAddress.Loopback, 0)
    Public ReadOnly Url As String

    Public Sub New(ParamArray script() As String)
        _tcp.Start()
        Url = $"http://127.0.0.1:{CType(_tcp.LocalEndpoint, IPEndPoint).Port}/ws"
        Task.Run(Sub()
                     For Each reply In script
                         Using client = _tcp.AcceptTcpClient()
                             If reply IsNot Nothing Then
                                 Dim stream = client.GetStream()
                                 ReadRequest(stream)
                                 Dim bytes = Encoding.UTF8.GetBytes(reply)
                                 stream.Write(bytes, 0, bytes.Length)
                             End If
                         End Using
                     Next
                 End Sub)
    End Sub

    Public Shared Function Http(status As String, body As String) As String
        Return $"HTTP/1.1 {status}{vbCrLf}Content-Type: text/xml; charset=utf-8{vbCrLf}" &
               $"Content-Length: {Encoding.UTF8.GetByteCount(body)}{vbCrLf}Connection: close{vbCrLf}{vbCrLf}{body}"
    End Function

    Private Shared Sub ReadRequest(stream As NetworkStream)
        Dim head As New List(Of Byte)
        Do Until head.Count >= 4 AndAlso Encoding.ASCII.GetString(head.ToArray(), head.Count - 4, 4) = vbCrLf & vbCrLf
            head.Add(CByte(stream.ReadByte()))
        Loop
        Dim length = Text.RegularExpressions.Regex.Match(Encoding.ASCII.GetString(head.ToArray()), "Content-Length: *(\d+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim left = If(length.Success, Integer.Parse(length.Groups(1).Value), 0)
        Dim buffer(4095) As Byte
        While left > 0
            left -= stream.Read(buffer, 0, Math.Min(left, buffer.Length))
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _tcp.Stop()
    End Sub
End Class
