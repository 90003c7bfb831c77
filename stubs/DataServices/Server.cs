// Stand-in for the web data services that the database extensions and the browser call. It is
// not any service's code: ONE small HttpListener program on 127.0.0.1 that serves each service
// under its own path prefix (/bea/, /bls/, ...). Each ServiceHandler subclass (one file a
// service) computes its answers from the request and its small data files under data/<service>/.
// Start by hand: mono DataServices.exe <port> (add https to serve https with the certificate in data/https)
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;

namespace DataServices
{
    public abstract class ServiceHandler
    {
        /// <summary>The path prefix it serves, e.g. "/bea/".</summary>
        public abstract string Prefix { get; }

        /// <summary>Answers one request; path is what follows the prefix.</summary>
        public abstract void Handle(HttpListenerContext context, string path);

        protected string DataPath(string name)
        {
            return Path.Combine(Server.DataFolder, Prefix.Trim('/'), name);
        }

        protected string ReadData(string name)
        {
            return File.ReadAllText(DataPath(name));
        }

        protected static string ReadBody(HttpListenerContext context)
        {
            using (var reader = new StreamReader(context.Request.InputStream, context.Request.ContentEncoding ?? Encoding.UTF8))
                return reader.ReadToEnd();
        }

        protected static void Reply(HttpListenerContext context, int status, string contentType, string body)
        {
            var bytes = Encoding.UTF8.GetBytes(body ?? "");
            context.Response.StatusCode = status;
            context.Response.ContentType = contentType;
            context.Response.ContentLength64 = bytes.Length;
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
        }

        protected static void ReplyFile(HttpListenerContext context, string contentType, string path)
        {
            context.Response.StatusCode = 200;
            context.Response.ContentType = contentType;
            using (var file = File.OpenRead(path))
            {
                context.Response.ContentLength64 = file.Length;
                file.CopyTo(context.Response.OutputStream);
            }
        }
    }

    public static class Server
    {
        // CodeBase, not Location: a test runner may run a shadow copy that lacks the data folder.
        public static string DataFolder = Path.Combine(Path.GetDirectoryName(new Uri(typeof(Server).Assembly.CodeBase).LocalPath), "data");

        static readonly List<ServiceHandler> Handlers = typeof(Server).Assembly.GetTypes()
            .Where(t => t.IsSubclassOf(typeof(ServiceHandler)) && !t.IsAbstract)
            .Select(t => (ServiceHandler)Activator.CreateInstance(t)).ToList();

        /// <summary>Starts serving on 127.0.0.1:port (a free one when port is 0) and returns the base address.</summary>
        public static string Start(int port = 0)
        {
            return Start(port, "http");
        }

        /// <summary>
        /// Like Start, over https with the certificate and key kept beside it (data/https, CN=127.0.0.1),
        /// which it first adds to the current user's trusted roots in Mono's store. The pair was made
        /// once with makecert and kept: now and then makecert makes a key with a part that starts with a
        /// zero byte, and Mono's TLS server refuses such a key at every handshake. Mono's HttpListener
        /// takes a port's certificate and key from &lt;ApplicationData&gt;/.mono/httplistener/&lt;port&gt;.cer
        /// and .pvk: the pair is copied there.
        /// </summary>
        public static string StartHttps(int port = 0)
        {
            port = port == 0 ? FreePort() : port;
            var certificate = Path.Combine(DataFolder, "https", "127.0.0.1.cer");
            Trust(certificate);
            var folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".mono", "httplistener");
            Directory.CreateDirectory(folder);
            File.Copy(certificate, Path.Combine(folder, port + ".cer"), true);
            File.Copy(Path.ChangeExtension(certificate, ".pvk"), Path.Combine(folder, port + ".pvk"), true);
            return Start(port, "https");
        }

        /// <summary>
        /// Adds the certificate to the current user's trusted roots in Mono's store (through
        /// Mono.Security), in place of one with its subject from an earlier run.
        /// </summary>
        static void Trust(string cer)
        {
            var security = Assembly.Load("Mono.Security, Version=4.0.0.0, Culture=neutral, PublicKeyToken=0738eb9f132ed756");
            var certificateType = security.GetType("Mono.Security.X509.X509Certificate");
            var certificate = Activator.CreateInstance(certificateType, File.ReadAllBytes(cer));
            var stores = security.GetType("Mono.Security.X509.X509StoreManager").GetProperty("NewCurrentUser").GetValue(null);
            var trusted = stores.GetType().GetProperty("TrustedRoot").GetValue(stores);
            var subject = certificateType.GetProperty("SubjectName");
            foreach (var earlier in ((IEnumerable)trusted.GetType().GetProperty("Certificates").GetValue(trusted)).Cast<object>().ToList())
                if (Equals(subject.GetValue(earlier), subject.GetValue(certificate)))
                    trusted.GetType().GetMethod("Remove", new[] { certificateType }).Invoke(trusted, new[] { earlier });
            trusted.GetType().GetMethod("Import", new[] { certificateType }).Invoke(trusted, new[] { certificate });
        }

        /// <summary>A port on 127.0.0.1 that nothing listens on at the moment.</summary>
        public static int FreePort()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            var port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        static string Start(int port, string scheme)
        {
            port = port == 0 ? FreePort() : port;
            var address = scheme + "://127.0.0.1:" + port + "/";
            var listener = new HttpListener();
            listener.Prefixes.Add(address);
            listener.Start();
            new Thread(() => Serve(listener)) { IsBackground = true }.Start();
            return address;
        }

        static void Serve(HttpListener listener)
        {
            while (listener.IsListening)
            {
                var context = listener.GetContext();
                ThreadPool.QueueUserWorkItem(_ => Answer(context));
            }
        }

        static void Answer(HttpListenerContext context)
        {
            var path = context.Request.Url.AbsolutePath;
            Console.WriteLine("{0} {1}", context.Request.HttpMethod, context.Request.Url.PathAndQuery);
            try
            {
                var handler = Handlers.FirstOrDefault(h => path.StartsWith(h.Prefix, StringComparison.OrdinalIgnoreCase));
                if (handler == null)
                {
                    context.Response.StatusCode = 404;
                }
                else
                {
                    handler.Handle(context, path.Substring(handler.Prefix.Length));
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
                try { context.Response.StatusCode = 500; } catch (InvalidOperationException) { }
            }
            finally
            {
                context.Response.Close();
            }
        }

        public static int Main(string[] args)
        {
            if (args.Length != 1 && (args.Length != 2 || args[1] != "https"))
            {
                Console.WriteLine("usage: DataServices <port> [https]");
                return 2;
            }
            Console.WriteLine("listening on " + (args.Length == 2 ? StartHttps(int.Parse(args[0])) : Start(int.Parse(args[0]))));
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }
    }
}
