/*
 * Packs one remote call into a single octet-stream SOAP attachment, unpacks the server's reply
 * attachments, and passes progress and cancellation to a BackgroundWorker. CreateAttachment and
 * ProcessAttachment are static and share no state; the caller supplies the stored call, the RSA
 * public key and the session key. Reply attachments are read in a fixed order: the serialized
 * result first, then raw bytes when the result is a binary-file response, then an optional server
 * trace.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Security.Cryptography;
using DI;
using DI.Classes;
using LANBEFEN.Application;
using log4net;
using Microsoft.Web.Services2.Attachments;

namespace Magellan.Client
{   public class AttachmentProcessorUtility
    {   private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private readonly BackgroundWorker _bW;
        private readonly DoWorkEventArgs _e;

        public AttachmentProcessorUtility(BackgroundWorker _bW, DoWorkEventArgs _e)
        {   this._bW = _bW;
            this._e = _e;
        }

        /// <summary>
        /// Returns true only when both a worker and event args were supplied and cancellation is
        /// pending. In that case it marks the work as cancelled and reports "Cancelled" instead of
        /// the message. If either value is null it reports nothing and returns false.
        /// </summary>
        public bool ReportProgress(int percentProgress, string message)
        {   if ((_bW != null) && (_e != null))
            {   if (_bW.CancellationPending)
                {   _e.Cancel = true;
                    _bW.ReportProgress(percentProgress, "Cancelled");
                    return true;
                }
                _bW.ReportProgress(percentProgress, message);
            }
            return false;
        }

        public static Attachment CreateAttachment(StoredCall storedCall, RSAParameters publicKey, SessionKeyClass sessionKey)
        {   Trace trace = new Trace(true);
            RSACryptoServiceProvider rsa = null;
            // An RSA provider is built only for public-key encryption; for any other encryption
            // type, ToStream receives null.
            if (storedCall.EncryptionType == EnumEncryptionType.PublicKey)
            {   rsa = new RSACryptoServiceProvider();
                rsa.ImportParameters(publicKey);
            }

            Serializable serializable = new Serializable(storedCall.EncryptionType, storedCall.CompressionType, storedCall.SerializationType);
            serializable.ac.Arguments = storedCall.Args;

            Stream stream = serializable.ToStream(rsa, sessionKey, trace);
            return new Attachment("application/octet-stream", stream);
        }

        public static object ProcessAttachment(AttachmentCollection attachments, SessionKeyClass sessionKey, out string WebServiceQueryId)
        {   WebServiceQueryId = null;
            Trace trace = new Trace(true);
            int count = 0;
            // The counter walks the attachments in order. With a binary result and a trace, index
            // 0 is the result, 1 holds the file bytes and 2 the trace; without a binary result,
            // the trace is at index 1.
            Stream stream = attachments[count++].Stream;
            Serializable serializable = Serializable.FromStream(stream, null, sessionKey, trace);
            object result = serializable.ac.Result;
            BinaryFileResponse binaryFileResponse = result as BinaryFileResponse;
            if (binaryFileResponse != null)
            {   stream = attachments[count++].Stream;
                stream.Position = 0;
                binaryFileResponse.BinaryContent = ((MemoryStream)stream).ToArray();
            }
            // The trace attachment is optional; when it is absent, WebServiceQueryId stays null.
            if (attachments.Count > count)
            {   stream = attachments[count++].Stream;
                serializable = Serializable.FromStream(stream, null, sessionKey, trace);
                Trace serverTrace = serializable.ac.Result as Trace;
                if (serverTrace != null)
                {   if (Log.IsDebugEnabled)
                        Log.Debug("Server trace:" + Environment.NewLine + serverTrace.toLogEntry(true));
                    WebServiceQueryId = serverTrace.QueryId;
                }
            }
            return result;
        }
    }
}
