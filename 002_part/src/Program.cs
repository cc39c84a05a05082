/*
 * Sends one HTTP request with HttpWebRequest and prints diagnostics about it. Optional positional
 * arguments give the URL, the method and a certificate thumbprint. Runtime and TLS settings, plus
 * any selected certificate, go to standard error. The status, final URI and start of the body go
 * to standard output with exit code 0. Any exception instead prints its chain and returns 1.
 */
using System;
using System.IO;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using System.Text;

/// <summary>net48 HttpWebRequest probe: reports TLS settings, client certificate selection and the endpoint's response.</summary>
internal class HttpCertificateProbe
{
    private static int Main(string[] args)
    {
        try
        {
            // Missing arguments fall back to defaults; an empty or whitespace thumbprint means no
            // client certificate is attached.
            var url = args.Length > 0 ? args[0] : "https://prewww1.aeat.es/";
            var method = args.Length > 1 ? args[1] : "GET";
            var thumb = args.Length > 2 ? args[2] : "";
            Console.Error.WriteLine("PROC_64=" + Environment.Is64BitProcess + " CLR=" + Environment.Version);
            // SystemDefault leaves the TLS version choice to the operating system, and disabling
            // Expect100Continue sends a POST body without waiting for a 100 Continue reply.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.SystemDefault;
            ServicePointManager.Expect100Continue = false;
            Console.Error.WriteLine("SecurityProtocol=" + ServicePointManager.SecurityProtocol + " Expect100=" + ServicePointManager.Expect100Continue);
            var request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = method;
            request.UserAgent = "Mozilla/5.0";
            request.Accept = "text/xml, application/xml, */*";
            request.ContentType = "text/xml; charset=utf-8";
            request.KeepAlive = false;
            request.Timeout = 30000;
            request.ReadWriteTimeout = 30000;
            if (!string.IsNullOrWhiteSpace(thumb))
            {
                X509Certificate2 picked = null;
                // CurrentUser is searched first, so a certificate present in both stores comes
                // from CurrentUser, and LocalMachine is opened only when nothing matched there.
                foreach (var loc in new[] { StoreLocation.CurrentUser, StoreLocation.LocalMachine })
                {
                    using (var st = new X509Store(StoreName.My, loc))
                    {
                        st.Open(OpenFlags.ReadOnly);
                        // Passing false for validOnly also matches expired or untrusted
                        // certificates; HasKey is logged because a certificate without its private
                        // key cannot authenticate the client.
                        foreach (X509Certificate2 cand in st.Certificates.Find(X509FindType.FindByThumbprint, thumb, false))
                        {
                            picked = cand;
                            Console.Error.WriteLine("CERT_LOC=" + loc + " HasKey=" + cand.HasPrivateKey + " Subj=" + cand.Subject);
                            break;
                        }
                    }
                    if (picked != null)
                    {
                        break;
                    }
                }
                if (picked == null)
                {
                    throw new Exception("cert not found");
                }
                request.ClientCertificates.Add(picked);
            }
            // The comparison is case-sensitive, so "post" sends no body; ContentLength is set
            // before the stream is opened.
            if (method == "POST")
            {
                var b = Encoding.UTF8.GetBytes("<dummy />");
                request.ContentLength = b.Length;
                using (var rs = request.GetRequestStream())
                {
                    rs.Write(b, 0, b.Length);
                }
            }
            HttpWebResponse resp = null;
            try
            {
                resp = (HttpWebResponse)request.GetResponse();
            }
            catch (WebException e) when (e.Response is HttpWebResponse hr)
            {
                resp = hr;
            }
            using (resp)
            {
                using (var r = new StreamReader(resp.GetResponseStream(), Encoding.UTF8))
                {
                    var body = r.ReadToEnd();
                    Console.WriteLine("STATUS=" + (int)resp.StatusCode + " URI=" + resp.ResponseUri);
                    // A 1000-character body prints only its first 400 characters, with line breaks
                    // turned into spaces to keep the output on one line.
                    Console.WriteLine(body.Substring(0, Math.Min(400, body.Length)).Replace('\n', ' ').Replace('\r', ' '));
                }
            }
            return 0;
        }
        catch (Exception e)
        {
            // Each nested InnerException is printed, outermost first, so a cause wrapped inside a
            // WebException stays visible.
            var current = e;
            while (current != null)
            {
                Console.Error.WriteLine(current.GetType().FullName + ": " + current.Message);
                current = current.InnerException;
            }
            return 1;
        }
    }
}
