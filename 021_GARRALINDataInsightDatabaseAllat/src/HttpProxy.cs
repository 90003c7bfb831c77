/*
 * Applies a ProxyConfig to the web service client. The proxy is either the system default or one
 * built from address and port, each with default or explicit credentials. After that, redirect
 * following and service credentials are optionally set.
 */
using System;
using System.Net;

namespace GARRALIN.DataInsight.Database.Allatia
{
    internal class HttpProxy
    {
        public static void SetupHTTPProxy(Magellan.Service clientProxy, ProxyConfig pc)
        {
            if (pc.ProxyUseProxy)
            {
                if (pc.ProxyDetectProxy)
                {
                    clientProxy.Proxy = WebRequest.DefaultWebProxy;
                    // In the detected case, explicit credentials need both a user and a password.
                    // If either is empty, the logged-on user's network credentials are used.
                    if (string.IsNullOrEmpty(pc.ProxyUser) || string.IsNullOrEmpty(pc.ProxyPassword))
                    {
                        clientProxy.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials;
                        clientProxy.UseDefaultCredentials = true;
                    }
                    else
                    {
                        clientProxy.Proxy.Credentials = new NetworkCredential(pc.ProxyUser, pc.ProxyPassword);
                    }
                }
                else
                {
                    var proxyUri = new UriBuilder("http", pc.ProxyAddress, int.Parse(pc.ProxyPort));
                    var proxy = new WebProxy(proxyUri.Uri.AbsoluteUri);
                    // Here only an empty user triggers default credentials, so a user with an
                    // empty password is sent as given.
                    if (string.IsNullOrEmpty(pc.ProxyUser))
                    {
                        proxy.Credentials = CredentialCache.DefaultCredentials;
                        clientProxy.UseDefaultCredentials = true;
                    }
                    else
                    {
                        proxy.Credentials = new NetworkCredential(pc.ProxyUser, pc.ProxyPassword);
                    }
                    clientProxy.Proxy = proxy;
                }
            }

            if (!pc.IxbetroSupport)
            {
                return;
            }

            // With IxbetroSupport, redirects are followed and the proxy user and password are
            // also sent to the service itself.
            clientProxy.AllowAutoRedirect = true;
            clientProxy.Credentials = new NetworkCredential(pc.ProxyUser, pc.ProxyPassword);
        }
    }
}
