using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Runtime.InteropServices;
using System.Security.Authentication;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;

internal static class Program
{
    private static int Main(string[] args)
    {
        try
        {
            var options = ParseArgs(args);
            var url = options.ContainsKey("url") ? options["url"] : "https://prewww1.aeat.es/wlpl/TIKE-CONT/ws/SistemaFacturacion/VerifactuSOAP";
            var transport = options.ContainsKey("transport") ? options["transport"] : "webrequest";
            var method = options.ContainsKey("method") ? options["method"] : (options.ContainsKey("request") ? "POST" : "GET");
            var body = options.ContainsKey("body") ? options["body"] : (options.ContainsKey("request") ? options["request"] : "");
            var ua = options.ContainsKey("user-agent") ? options["user-agent"] : "";
            var accept = options.ContainsKey("accept") ? options["accept"] : "";
            var close = options.ContainsKey("close");
            var auth = !options.ContainsKey("no-cert");
            var cryptDb = options.ContainsKey("crypt-db")
                ? options["crypt-db"]
                : CertLoader.DefaultCryptDb;
            var cif = options.ContainsKey("cif") ? options["cif"] : "B00000000";
            var flags = options.ContainsKey("flags") ? options["flags"] : "user";
            var tls = options.ContainsKey("tls") ? options["tls"].Trim().ToLowerInvariant() : "12";
            var noProxy = options.ContainsKey("no-proxy");

            Console.Error.WriteLine("PROC_64=" + Environment.Is64BitProcess + " OS_64=" + Environment.Is64BitOperatingSystem + " CLR=" + Environment.Version);
            ServicePointManager.SecurityProtocol = ResolveSecurityProtocol(tls);
            ServicePointManager.Expect100Continue = false;

            X509Certificate2 cert = null;
            if (auth)
            {
                cert = CertLoader.LoadCertificateFromCryptDb(cryptDb, cif, flags);
                Console.Error.WriteLine("CERT=" + cert.Subject);
                Console.Error.WriteLine("THUMB=" + cert.Thumbprint + " HasPrivateKey=" + cert.HasPrivateKey + " NotAfter=" + cert.NotAfter.ToString("O"));
            }
            Console.Error.WriteLine("TLS=" + tls + " SecurityProtocol=" + ServicePointManager.SecurityProtocol + " noProxy=" + noProxy);

            string responseBody;
            if (transport.Equals("httpclient", StringComparison.OrdinalIgnoreCase))
            {
                responseBody = SendHttpClient(url, method, body, cert, ua, accept, close, tls, noProxy);
            }
            else
            {
                responseBody = SendWebRequest(url, method, body, cert, ua, accept, close, noProxy);
            }
            if (options.ContainsKey("response"))
            {
                File.WriteAllText(options["response"], responseBody, new UTF8Encoding(false));
            }

            return 0;
        }
        catch (Exception ex)
        {
            var depth = 0;
            for (var e = ex; e != null && depth < 8; e = e.InnerException, depth++)
            {
                Console.Error.WriteLine((depth == 0 ? "ERR" : ("INNER" + depth)) + "=" + e.GetType().FullName + ": " + e.Message);
            }
            return 1;
        }
    }

    private static string SendHttpClient(string url, string method, string bodyPath, X509Certificate2 cert, string userAgent, string accept, bool close, string tls, bool noProxy)
    {
        using (var handler = new HttpClientHandler())
        {
            handler.SslProtocols = ResolveSslProtocols(tls);
            if (noProxy)
            {
                handler.UseProxy = false;
            }
            if (cert != null)
            {
                handler.ClientCertificateOptions = ClientCertificateOption.Manual;
                handler.ClientCertificates.Add(cert);
            }
            using (var client = new HttpClient(handler))
            {
                client.Timeout = TimeSpan.FromSeconds(60);
                using (var req = new HttpRequestMessage(new HttpMethod(method), url))
                {
                    req.Version = System.Net.HttpVersion.Version11;
                    if (close)
                    {
                        req.Headers.ConnectionClose = true;
                    }
                    if (!string.IsNullOrWhiteSpace(userAgent))
                    {
                        req.Headers.TryAddWithoutValidation("User-Agent", userAgent);
                    }
                    if (!string.IsNullOrWhiteSpace(accept))
                    {
                        req.Headers.TryAddWithoutValidation("Accept", accept);
                    }
                    if (!string.IsNullOrWhiteSpace(bodyPath))
                    {
                        var bodyText = File.ReadAllText(bodyPath, Encoding.UTF8);
                        req.Content = new StringContent(bodyText, Encoding.UTF8, "text/xml");
                    }
                    var resp = client.SendAsync(req).GetAwaiter().GetResult();
                    var responseBody = resp.Content.ReadAsStringAsync().GetAwaiter().GetResult();
                    Console.WriteLine("STATUS=" + (int)resp.StatusCode);
                    Console.WriteLine("REASON=" + resp.ReasonPhrase);
                    Console.WriteLine("BODY_HEAD=" + Head(responseBody));
                    return responseBody;
                }
            }
        }
    }

    private static string SendWebRequest(string url, string method, string bodyPath, X509Certificate2 cert, string userAgent, string accept, bool close, bool noProxy)
    {
        var request = (HttpWebRequest)WebRequest.Create(url);
        if (noProxy)
        {
            request.Proxy = null;
        }
        request.Method = method;
        request.ProtocolVersion = System.Net.HttpVersion.Version11;
        request.KeepAlive = !close;
        request.Timeout = 60000;
        request.ReadWriteTimeout = 60000;
        request.Accept = string.IsNullOrWhiteSpace(accept) ? "text/xml, application/xml, */*" : accept;
        if (!string.IsNullOrWhiteSpace(userAgent))
        {
            request.UserAgent = userAgent;
        }
        if (cert != null)
        {
            request.ClientCertificates.Add(cert);
        }

        if (!string.IsNullOrWhiteSpace(bodyPath))
        {
            var bytes = Encoding.UTF8.GetBytes(File.ReadAllText(bodyPath, Encoding.UTF8));
            request.ContentType = "text/xml; charset=utf-8";
            request.ContentLength = bytes.Length;
            using (var s = request.GetRequestStream())
            {
                s.Write(bytes, 0, bytes.Length);
            }
        }

        HttpWebResponse resp = null;
        try
        {
            resp = (HttpWebResponse)request.GetResponse();
        }
        catch (WebException wex) when (wex.Response is HttpWebResponse exResp)
        {
            resp = exResp;
        }

        using (resp)
        using (var stream = resp.GetResponseStream())
        using (var reader = new StreamReader(stream, Encoding.UTF8))
        {
            var responseBody = reader.ReadToEnd();
            Console.WriteLine("STATUS=" + (int)resp.StatusCode);
            Console.WriteLine("REASON=" + resp.StatusDescription);
            Console.WriteLine("BODY_HEAD=" + Head(responseBody));
            return responseBody;
        }
    }

    private static string Head(string s)
    {
        return (s ?? "").Replace("\r", " ").Replace("\n", " ").Substring(0, Math.Min(600, (s ?? "").Length));
    }

    private static SecurityProtocolType ResolveSecurityProtocol(string tls)
    {
        switch ((tls ?? "").Trim().ToLowerInvariant())
        {
            case "system":
            case "default":
                return SecurityProtocolType.SystemDefault;
            case "13":
            case "1.3":
                return SecurityProtocolType.Tls13;
            case "all":
            case "12+13":
            case "13+12":
                return SecurityProtocolType.Tls12 | SecurityProtocolType.Tls13;
            default:
                return SecurityProtocolType.Tls12;
        }
    }

    private static SslProtocols ResolveSslProtocols(string tls)
    {
        switch ((tls ?? "").Trim().ToLowerInvariant())
        {
            case "system":
            case "default":
                return SslProtocols.None;
            case "13":
            case "1.3":
                return SslProtocols.Tls13;
            case "all":
            case "12+13":
            case "13+12":
                return SslProtocols.Tls12 | SslProtocols.Tls13;
            default:
                return SslProtocols.Tls12;
        }
    }

    private static Dictionary<string, string> ParseArgs(string[] args)
    {
        var result = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        for (var i = 0; i < args.Length; i++)
        {
            if (args[i].StartsWith("--"))
            {
                var k = args[i].Substring(2);
                var v = "true";
                if (i + 1 < args.Length && !args[i + 1].StartsWith("--"))
                {
                    v = args[++i];
                }
                result[k] = v;
            }
        }
        return result;
    }
}

/// <summary>Loads the client certificate that the crypt database holds for a CIF; Listener2v uses it too.</summary>
public static class CertLoader
{
    [DllImport("crypt32.dll", SetLastError = true, CharSet = CharSet.Unicode)]
    private static extern bool CryptUnprotectData(
        ref DATA_BLOB pDataIn,
        string szDataDescr,
        IntPtr pOptionalEntropy,
        IntPtr pvReserved,
        IntPtr pPromptStruct,
        int dwFlags,
        ref DATA_BLOB pDataOut);

    [DllImport("kernel32.dll", SetLastError = true)]
    private static extern IntPtr LocalFree(IntPtr hMem);

    private struct DATA_BLOB
    {
        public int cbData;
        public IntPtr pbData;
    }

    internal static readonly string DefaultCryptDb = Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
        "Print2Veri",
        "Crypt",
        "crypt.sqlite");

    /// <summary>Returns null when the database holds no certificate for the CIF; an empty cryptDb means the default one.</summary>
    public static X509Certificate2 LoadClientCertificateFromCryptDb(string cif, string cryptDb)
    {
        return LoadCertificateFromCryptDb(string.IsNullOrWhiteSpace(cryptDb) ? DefaultCryptDb : cryptDb, cif, "user");
    }

    internal static X509Certificate2 LoadCertificateFromCryptDb(string dbPath, string cif, string flagsName)
    {
        byte[] encrypted;
        using (var conn = new SQLiteConnection("Data Source=" + dbPath + ";Version=3;Read Only=True;"))
        {
            conn.Open();
            using (var cmd = new SQLiteCommand("SELECT cert_blob FROM companyDetails WHERE cif=@cif", conn))
            {
                cmd.Parameters.AddWithValue("@cif", cif);
                encrypted = (byte[])cmd.ExecuteScalar();
            }
        }
        if (encrypted == null)
        {
            return null;
        }

        var unprot = DpapiUnprotect(encrypted);
        var storageFlags = X509KeyStorageFlags.Exportable | X509KeyStorageFlags.PersistKeySet;
        if (flagsName.Equals("machine", StringComparison.OrdinalIgnoreCase))
        {
            storageFlags |= X509KeyStorageFlags.MachineKeySet;
        }
        else if (flagsName.Equals("ephemeral", StringComparison.OrdinalIgnoreCase))
        {
            storageFlags = X509KeyStorageFlags.Exportable | X509KeyStorageFlags.EphemeralKeySet;
        }
        else
        {
            storageFlags |= X509KeyStorageFlags.UserKeySet;
        }

        var cert = new X509Certificate2(unprot, string.Empty, storageFlags);
        if (!cert.HasPrivateKey)
        {
            throw new InvalidOperationException("Certificate has no private key");
        }

        return cert;
    }

    private static byte[] DpapiUnprotect(byte[] encrypted)
    {
        var inBlob = new DATA_BLOB();
        var outBlob = new DATA_BLOB();
        try
        {
            inBlob.cbData = encrypted.Length;
            inBlob.pbData = Marshal.AllocHGlobal(encrypted.Length);
            Marshal.Copy(encrypted, 0, inBlob.pbData, encrypted.Length);

            if (!CryptUnprotectData(ref inBlob, null, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, 0, ref outBlob))
            {
                throw new CryptographicException(Marshal.GetLastWin32Error());
            }

            var output = new byte[outBlob.cbData];
            Marshal.Copy(outBlob.pbData, output, 0, output.Length);
            return output;
        }
        finally
        {
            if (inBlob.pbData != IntPtr.Zero)
            {
                Marshal.FreeHGlobal(inBlob.pbData);
            }
            if (outBlob.pbData != IntPtr.Zero)
            {
                LocalFree(outBlob.pbData);
            }
        }
    }

}
