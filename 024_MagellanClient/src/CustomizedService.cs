/*
 * A SOAP client that turns off HTTP keep-alive on each request it creates when DisableKeepAlive is
 * set. WorkspaceClient copies that flag from ProxyConfig only when IxbetroSupport is on.
 */
using System;
using System.Net;
using Magellan.Client.localhost;
using Microsoft.Web.Services2;

namespace Magellan.Client
{   public class CustomizedService: Service
    {   public bool DisableKeepAlive = false;

        protected override WebRequest GetWebRequest(Uri uri)
        {   var gwr = (SoapWebRequest)base.GetWebRequest(uri);
            var hwr = (HttpWebRequest)gwr.Request;

            if (DisableKeepAlive)
                hwr.KeepAlive = false;

            return gwr;
        }
    }
}
