/*
 * Sets up the static connection state shared by every call made through the transparent proxy: the
 * SOAP service client, the server's RSA public key and a per-connection TripleDES session key.
 * Connect builds the service client and any HTTP proxy, fetches the public key with the shorter
 * connection timeout, generates the session key and logs in, in that order, because later calls
 * encrypt with the stored keys. ConnectLocal also turns off compression after connecting. Because
 * these fields are static, a new connection replaces the state used by earlier clients.
 */
using System;
using System.Net;
using System.Reflection;
using System.Security.Cryptography;
using DI.Classes;
using LANBEFEN.Application;
using log4net;
using Microsoft.Web.Services2.Addressing;

namespace Magellan.Client
{   public abstract class WorkspaceClient : WorkspaceInterface2012
    {   private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        public static CustomizedService ClientProxy;
        public static DI.Classes.SessionKeyClass SessionKey;
        public static RSAParameters PublicKey;

        /// <summary>
        /// Both timeouts are set in seconds and stored in milliseconds; for example, Timeout = 60
        /// stores 60000. The getters convert back, so the defaults read as 30 and 120.
        /// </summary>
        public static int ConnectionTimeout { private get { return _connectionTimeout / 1000; } set { _connectionTimeout = value * 1000; } }
        public static int Timeout { private get { return _timeout / 1000; } set { _timeout = value * 1000; } }

        private static int _connectionTimeout = 30000;
        private static int _timeout = 120000;

        public static bool DisableCompression { get; private set; }

        static WorkspaceClient()
        {   DisableCompression = false;
        }

        public static WorkspaceClient ConnectWithProxy(ConnectionConfig cc, out User outUser, ProxyConfig pc)
        {   return Connect(cc, out outUser, pc);
        }

        public static WorkspaceClient ConnectLocal(ConnectionConfig cc, out User outUser)
        {   var connector = Connect(cc, out outUser);
            // This is set only after Connect returns, so the key exchange and login run before
            // compression is disabled.
            DisableCompression = true;
            return connector;
        }

        private static WorkspaceClient Connect(ConnectionConfig cc, out User outUser, ProxyConfig pc = null)
        {   ClientProxy = new CustomizedService { Url = CreateUrlFromHostConfigurationEntry(cc.Host).AbsoluteUri, CookieContainer = new CookieContainer() };
            // wsdl url add の後だと新しい URL に上書きされてしまうので再度設定する必要がある
            ClientProxy.Destination = new EndpointReference(new Uri(ClientProxy.Url.Replace("https:", "http:")), new Uri(ClientProxy.Url));
            // The HTTP proxy must be configured before the first call below, because that call
            // goes through ClientProxy.
            if (pc != null)
                SetupHTTPProxy(pc);

            var connector = (WorkspaceClient)new WorkspaceClientRealProxy().GetTransparentProxy();

            if (Log.IsDebugEnabled)
                Log.Debug("Connecting to " + ClientProxy.Url + "...");

            // The public key request uses the connection timeout; every later call, including
            // login, uses the longer call timeout.
            ClientProxy.Timeout = _connectionTimeout;
            var publicKey = connector.GetPublicKey();
            ClientProxy.Timeout = _timeout;
            // Stored before Login2, because building that call's attachment reads PublicKey when
            // its method requires public-key encryption.
            PublicKey = (RSAParameters)publicKey;

            var sessionKey = new TripleDESCryptoServiceProvider();
            sessionKey.GenerateKey();
            sessionKey.GenerateIV();
            SessionKey = new SessionKeyClass(sessionKey.Key, sessionKey.IV);

            var lp = new LoginParameters
            {   username = cc.UserName,
                password = cc.Password,
                billingCode = cc.BillingCode,
                clientVersion = cc.ClientVersion,
                application = cc.ApplicationName,
                sessionKeyForXml = SessionKey,
                profile = false,
                trace = Log.IsInfoEnabled,
                messaging = true,
                timeout = Timeout
            };

            // Login2 also goes through the proxy, which keeps this call so it can log in again
            // automatically.
            outUser = connector.Login2(lp);

            return connector;
        }

        private static Uri CreateUrlFromHostConfigurationEntry(string host)
        {   Uri _url;
            try
            {   _url = new Uri(host);
                if (_url.Scheme != "http" && _url.Scheme != "https")
                    _url = new Uri("http://" + host + "/DI.WebService/Service.asmx");
            }
            catch (UriFormatException)
            {   _url = new Uri("http://" + host + "/DI.WebService/Service.asmx");
            }
            return _url;
        }

        private static void SetupHTTPProxy(ProxyConfig pc)
        {   if (pc.ProxyUseProxy)     // Proxy使用の場合
            {   if (pc.ProxyDetectProxy)    // デフォルトProxy値使用の場合
                {   ClientProxy.Proxy = WebRequest.DefaultWebProxy;

                    // If either the user or the password is missing, the logged-on user's default
                    // network credentials are used instead.
                    if (string.IsNullOrEmpty(pc.ProxyUser) || string.IsNullOrEmpty(pc.ProxyPassword))
                    {   ClientProxy.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials;
                        ClientProxy.UseDefaultCredentials = true;
                    }
                    else
                    {   ClientProxy.Proxy.Credentials = new NetworkCredential(pc.ProxyUser, pc.ProxyPassword);
                    }
                }
                else    // Proxy のホスト名を手動で入力した場合
                {   var urib = new UriBuilder("http", pc.ProxyAddress, int.Parse(pc.ProxyPort));
                    var uri = urib.Uri;

                    var wp = new WebProxy(uri.AbsoluteUri);

                    if (string.IsNullOrEmpty(pc.ProxyUser))
                    {   wp.Credentials = CredentialCache.DefaultCredentials;
                        ClientProxy.UseDefaultCredentials = true;
                    }
                    else wp.Credentials = new NetworkCredential(pc.ProxyUser, pc.ProxyPassword);

                    ClientProxy.Proxy = wp;
                }
            }

            // This runs whether or not a proxy is used; without IxbetroSupport, nothing further
            // changes.
            if (!pc.IxbetroSupport)
                return;

            ClientProxy.AllowAutoRedirect = true;
            // The proxy user and password also serve as the service's own credentials.
            ClientProxy.Credentials = new NetworkCredential(pc.ProxyUser, pc.ProxyPassword);

            // Ixbetro support
            ClientProxy.DisableKeepAlive = pc.DisableKeepAlive;
        }
    }
}
