// Stand-in for the web services enhancements library (Microsoft.Web.Services2), which no registry
// serves here. Only the members the Magellan client calls, written from its callers. A SOAP call
// and its attachments travel together in one framed HTTP body (see Frames); both ends of that
// framing are this project's (the client here, the Magellan proxy stand-in in stubs/DataServices).
using System;
using System.IO;
using System.Net;
using System.Web.Services.Protocols;
using Microsoft.Web.Services2.Addressing;
using Microsoft.Web.Services2.Attachments;

namespace Microsoft.Web.Services2
{
    /// <summary>The attachments that go with one request or came with one response.</summary>
    public class SoapContext
    {
        private readonly AttachmentCollection _attachments = new AttachmentCollection();

        public AttachmentCollection Attachments
        {
            get { return _attachments; }
        }
    }

    /// <summary>A SOAP client whose calls carry the attachments of RequestSoapContext.</summary>
    public class WebServicesClientProtocol : SoapHttpClientProtocol
    {
        public WebServicesClientProtocol()
        {
            RequestSoapContext = new SoapContext();
        }

        public SoapContext RequestSoapContext { get; private set; }

        /// <summary>Set when a response arrives.</summary>
        public SoapContext ResponseSoapContext { get; internal set; }

        /// <summary>The addressed endpoint and the address the message is sent through.</summary>
        public EndpointReference Destination { get; set; }

        protected override WebRequest GetWebRequest(Uri uri)
        {
            return new SoapWebRequest(this, base.GetWebRequest(uri));
        }
    }

    /// <summary>
    /// Keeps the envelope the SOAP client writes, then sends it with the request attachments in
    /// one framed body through the underlying HTTP request, and hands the response envelope back
    /// with its attachments put into the protocol's ResponseSoapContext.
    /// </summary>
    public class SoapWebRequest : WebRequest
    {
        public const string FramedContentType = "application/x-soap-frames";

        private readonly WebServicesClientProtocol _protocol;
        private readonly MemoryStream _envelope = new MemoryStream();
        private string _contentType;

        internal SoapWebRequest(WebServicesClientProtocol protocol, WebRequest request)
        {
            _protocol = protocol;
            Request = request;
        }

        /// <summary>The underlying HTTP request.</summary>
        public WebRequest Request { get; private set; }

        public override string Method
        {
            get { return Request.Method; }
            set { Request.Method = value; }
        }

        public override WebHeaderCollection Headers
        {
            get { return Request.Headers; }
            set { Request.Headers = value; }
        }

        public override string ContentType
        {
            get { return _contentType; }
            set { _contentType = value; }
        }

        public override int Timeout
        {
            get { return Request.Timeout; }
            set { Request.Timeout = value; }
        }

        public override Uri RequestUri
        {
            get { return Request.RequestUri; }
        }

        public override Stream GetRequestStream()
        {
            return _envelope;
        }

        public override WebResponse GetResponse()
        {
            var records = new[] { new Attachment(_contentType, new MemoryStream(_envelope.ToArray())) };
            var body = new MemoryStream();
            Frames.Write(body, records, _protocol.RequestSoapContext.Attachments);
            Request.ContentType = FramedContentType;
            Request.ContentLength = body.Length;
            using (var stream = Request.GetRequestStream())
                body.WriteTo(stream);

            WebResponse answer;
            try
            {
                answer = Request.GetResponse();
            }
            catch (WebException exception)
            {
                // A SOAP fault comes with HTTP 500: its envelope is read like any other.
                if (exception.Response == null) throw;
                answer = exception.Response;
            }

            using (var response = answer)
            using (var stream = response.GetResponseStream())
            {
                var received = Frames.Read(stream);
                var context = new SoapContext();
                for (var i = 1; i < received.Count; i++)
                    context.Attachments.Add(received[i]);
                _protocol.ResponseSoapContext = context;
                return new SoapWebResponse(received[0], response.Headers);
            }
        }
    }

    /// <summary>The response envelope, as the SOAP client reads it.</summary>
    internal class SoapWebResponse : WebResponse
    {
        private readonly Attachment _envelope;
        private readonly WebHeaderCollection _headers;

        public SoapWebResponse(Attachment envelope, WebHeaderCollection headers)
        {
            _envelope = envelope;
            _headers = headers;
        }

        public override WebHeaderCollection Headers
        {
            get { return _headers; }
        }

        public override string ContentType
        {
            get { return _envelope.ContentType; }
            set { }
        }

        public override long ContentLength
        {
            get { return _envelope.Stream.Length; }
            set { }
        }

        public override Stream GetResponseStream()
        {
            return _envelope.Stream;
        }
    }
}

namespace Microsoft.Web.Services2.Attachments
{
    public class Attachment
    {
        public Attachment(string contentType, Stream stream)
        {
            ContentType = contentType;
            Stream = stream;
        }

        public string ContentType { get; private set; }

        public Stream Stream { get; private set; }
    }

    public class AttachmentCollection : System.Collections.ObjectModel.Collection<Attachment>
    {
    }
}

namespace Microsoft.Web.Services2.Addressing
{
    public class EndpointReference
    {
        public EndpointReference(Uri address, Uri via)
        {
            Address = address;
            Via = via;
        }

        public Uri Address { get; private set; }

        public Uri Via { get; private set; }
    }
}
