using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using Xunit;

/// <summary>AeatHttpSender.exe run as a process, the way Listener2v starts it.</summary>
public class SenderTests
{
    private static readonly string Exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AeatHttpSender.exe");
    private readonly string dir = Path.Combine(Path.GetTempPath(), "sender-" + Guid.NewGuid().ToString("N"));

    public SenderTests()
    {
        Directory.CreateDirectory(dir);
    }

    private static (int Code, string Out, string Err) Run(string args)
    {
        var psi = new ProcessStartInfo("mono", "\"" + Exe + "\" " + args) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
        using (var p = Process.Start(psi))
        {
            var err = p.StandardError.ReadToEndAsync();
            var output = p.StandardOutput.ReadToEnd();
            p.WaitForExit();
            return (p.ExitCode, output, err.Result);
        }
    }

    private string CryptDb(string nif)
    {
        var root = AppDomain.CurrentDomain.BaseDirectory;
        while (!Directory.Exists(Path.Combine(root, "stubs")))
        {
            root = Path.GetDirectoryName(root.TrimEnd('/'));
        }
        var db = Path.Combine(dir, "crypt.sqlite");
        var psi = new ProcessStartInfo("python3", "\"" + Path.Combine(root, "stubs", "make_crypt_db.py") + "\" " + nif + " \"" + db + "\"") { UseShellExecute = false };
        using (var p = Process.Start(psi))
        {
            p.WaitForExit();
            Assert.Equal(0, p.ExitCode);
        }
        return db;
    }

    /// <summary>Answers each request with its method and body followed by 700 characters, and keeps what it got.</summary>
    private sealed class Listener : IDisposable
    {
        private readonly HttpListener http = new HttpListener();
        public readonly ConcurrentQueue<(string Method, string UserAgent, string Accept, string Body)> Seen = new ConcurrentQueue<(string, string, string, string)>();
        public readonly string Url;

        public Listener()
        {
            var tcp = new TcpListener(IPAddress.Loopback, 0);
            tcp.Start();
            Url = "http://127.0.0.1:" + ((IPEndPoint)tcp.LocalEndpoint).Port + "/ws/";
            tcp.Stop();
            http.Prefixes.Add(Url);
            http.Start();
            Task.Run(() =>
            {
                while (http.IsListening)
                {
                    var ctx = http.GetContext();
                    var body = new StreamReader(ctx.Request.InputStream, Encoding.UTF8).ReadToEnd();
                    Seen.Enqueue((ctx.Request.HttpMethod, ctx.Request.UserAgent, ctx.Request.Headers["Accept"], body));
                    var reply = Encoding.UTF8.GetBytes(Answer(ctx.Request.HttpMethod, body));
                    ctx.Response.OutputStream.Write(reply, 0, reply.Length);
                    ctx.Response.Close();
                }
            });
        }

        public static string Answer(string method, string body) => method + ":" + body + new string('ñ', 700);

        public void Dispose() => http.Close();
    }

    [Theory]
    [InlineData("")]
    [InlineData("--transport httpclient")]
    public void HelperFormPostsTheRequestFileAndWritesTheWholeAnswer(string transport)
    {
        var db = CryptDb("B00000000");
        var request = Path.Combine(dir, "req.xml");
        var response = Path.Combine(dir, "resp.xml");
        File.WriteAllText(request, "<alta>señal</alta>", new UTF8Encoding(false));
        using (var listener = new Listener())
        {
            var r = Run("--url \"" + listener.Url + "\" --request \"" + request + "\" --response \"" + response + "\" --cif \"B00000000\" --crypt-db \"" + db + "\" " + transport);
            Assert.True(r.Code == 0, r.Err);
            Assert.Contains("CERT=SERIALNUMBER=B00000000, CN=B00000000", r.Err);
            Assert.Contains("STATUS=200\n", r.Out);
            Assert.Contains("REASON=OK\n", r.Out);
            Assert.Equal(Listener.Answer("POST", "<alta>señal</alta>"), File.ReadAllText(response, Encoding.UTF8));
            Assert.True(listener.Seen.TryDequeue(out var seen));
            Assert.Equal(("POST", "<alta>señal</alta>"), (seen.Method, seen.Body));
        }
    }

    [Fact]
    public void DiagnosticSendsPrintStatusReasonAndBodyHead()
    {
        var body = Path.Combine(dir, "body.xml");
        File.WriteAllText(body, "<x/>");
        using (var listener = new Listener())
        {
            var post = Run("--url " + listener.Url + " --transport httpclient --method POST --body \"" + body + "\" --no-cert --user-agent Probe/1 --accept text/plain --close --tls all --no-proxy");
            Assert.True(post.Code == 0, post.Err);
            Assert.Contains("TLS=all SecurityProtocol=Tls12, Tls13 noProxy=True", post.Err);
            var lines = post.Out.Split('\n');
            Assert.Equal(new[] { "STATUS=200", "REASON=OK" }, new[] { lines[0], lines[1] });
            Assert.Equal("BODY_HEAD=" + Listener.Answer("POST", "<x/>").Substring(0, 600), lines[2]);
            Assert.True(listener.Seen.TryDequeue(out var seen));
            Assert.Equal(("POST", "Probe/1", "text/plain", "<x/>"), seen);

            var get = Run("--url " + listener.Url + " --no-cert");
            Assert.True(get.Code == 0, get.Err);
            Assert.True(listener.Seen.TryDequeue(out seen));
            Assert.Equal(("GET", "text/xml, application/xml, */*", ""), (seen.Method, seen.Accept, seen.Body));
        }
    }

    [Fact]
    public void RefusedPortPrintsTheExceptionChain()
    {
        var r = Run("--url http://127.0.0.1:9/ --no-cert");
        Assert.Equal(1, r.Code);
        Assert.Contains("ERR=System.Net.WebException: Error: ConnectFailure (Connection refused)", r.Err);
        Assert.Contains("INNER1=System.Net.Sockets.SocketException: Connection refused", r.Err);
        Assert.Equal("", r.Out);
    }

    [Fact]
    public void CryptDbWithoutTheCifFails()
    {
        var r = Run("--url http://127.0.0.1:9/ --cif B11111111 --crypt-db \"" + CryptDb("B00000000") + "\"");
        Assert.Equal(1, r.Code);
        Assert.Contains("ERR=", r.Err);
        Assert.DoesNotContain("CERT=", r.Err);
    }
}
