using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using Xunit;

/// <summary>HttpCertificateProbe run as a process, with its certificate in Mono's store.</summary>
public class ProbeTests
{
    private static (int Code, string Out, string Err) Run(string home, string file, string args)
    {
        var psi = new ProcessStartInfo(file, args) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
        psi.EnvironmentVariables["HOME"] = home;
        psi.EnvironmentVariables["XDG_CONFIG_HOME"] = Path.Combine(home, ".config");
        using (var p = Process.Start(psi))
        {
            var err = p.StandardError.ReadToEndAsync();
            var output = p.StandardOutput.ReadToEnd();
            p.WaitForExit();
            return (p.ExitCode, output, err.Result);
        }
    }

    [Fact]
    public async Task PostsWithTheStoredCertificateAndReportsTheAnswer()
    {
        var home = Path.Combine(Path.GetTempPath(), "probe-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(home);
        Assert.Equal(0, Run(home, "openssl", "req -x509 -newkey rsa:2048 -nodes -days 30 -subj /CN=ProbeTest -keyout " + Path.Combine(home, "k.pem") + " -outform DER -out " + Path.Combine(home, "c.cer")).Code);
        Assert.Equal(0, Run(home, "certmgr", "-add -c My " + Path.Combine(home, "c.cer")).Code);
        var thumb = new System.Security.Cryptography.X509Certificates.X509Certificate2(Path.Combine(home, "c.cer")).Thumbprint;

        var tcp = new TcpListener(IPAddress.Loopback, 0);
        tcp.Start();
        var port = ((IPEndPoint)tcp.LocalEndpoint).Port;
        tcp.Stop();
        var url = "http://127.0.0.1:" + port + "/probe/";
        using (var listener = new HttpListener())
        {
            listener.Prefixes.Add(url);
            listener.Start();
            var served = Task.Run(() =>
            {
                var ctx = listener.GetContext();
                var body = new StreamReader(ctx.Request.InputStream).ReadToEnd();
                var reply = Encoding.UTF8.GetBytes(ctx.Request.HttpMethod + " got " + body + "\n" + new string('x', 500));
                ctx.Response.StatusCode = 404;
                ctx.Response.OutputStream.Write(reply, 0, reply.Length);
                ctx.Response.Close();
            });
            var probe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HttpCertificateProbe.exe");
            var found = Run(home, "mono", probe + " " + url + " POST " + thumb);
            await served;
            Assert.True(found.Code == 0, found.Err);
            Assert.Contains("SecurityProtocol=SystemDefault Expect100=False", found.Err);
            Assert.Contains("CERT_LOC=CurrentUser HasKey=False Subj=CN=ProbeTest", found.Err);
            var lines = found.Out.Split('\n');
            Assert.Equal("STATUS=404 URI=" + url, lines[0]);
            Assert.StartsWith("POST got <dummy /> xxx", lines[1]);
            Assert.Equal(400, lines[1].TrimEnd('\r').Length);

            var missing = Run(home, "mono", probe + " " + url + " GET " + new string('A', 40));
            Assert.Equal(1, missing.Code);
            Assert.Contains("System.Exception: cert not found", missing.Err);
        }
    }
}
