/*
 * Intercepts every WorkspaceClient method call, sends it to the server as one encrypted attachment
 * through the EntryPoint31 web method, and returns the decoded reply. Calls are serialized on the
 * proxy's monitor. The first GetPublicKey call and the latest Login2 call are kept. When a call
 * fails because the session expired, both are replayed and the original call is retried once.
 */
using System;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Threading;
using DI.Classes;
using log4net;

namespace Magellan.Client
{   internal class WorkspaceClientRealProxy : RealProxy
    {   private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private StoredCall _callGetPublicKey;
        private StoredCall _callLogin;

        internal WorkspaceClientRealProxy() : base(typeof(WorkspaceClient))
        {
        }

        public override IMessage Invoke(IMessage m)
        {   try
            {   return InternalInvoke(m);
            }
            catch (Exception exception)
            {   var mcm = (IMethodCallMessage)m;

                // Automatic relogin needs all of these: the expiry text in the message, both
                // stored calls, and a method other than Logout. Otherwise the exception propagates
                // unchanged.
                if (!exception.Message.Contains("Session has expired.") || _callGetPublicKey == null || _callLogin == null || mcm.MethodName == "Logout")
                    throw;

                Log.Warn("Session expired - automatic relogin.");

                lock (this)
                {   WorkspaceClient.PublicKey = (System.Security.Cryptography.RSAParameters)InternalInternalInvoke(_callGetPublicKey);
                    InternalInternalInvoke(_callLogin);
                }

                Log.Warn("Session expired - automatic relogin succeeded.");

                // The retry calls InternalInvoke directly, so a second failure is not retried.
                return InternalInvoke(m);
            }
        }

        private IMessage InternalInvoke(IMessage m)
        {   var mcm = (IMethodCallMessage)m;
            // KeepAlive does not wait for a busy proxy: if another call holds the monitor, it
            // returns a null result immediately.
            if (mcm.MethodName == "KeepAlive")
            {   if (!Monitor.TryEnter(this))
                    return new ReturnMessage(null, null, 0, null, mcm);
            }
            else Monitor.Enter(this);

            try
            {   var call = new StoredCall(m);
                var result = InternalInternalInvoke(call);

                // A server-side ExceptionInfo becomes an ApplicationException that carries its
                // message.
                if (result is ExceptionInfo)
                    return new ReturnMessage(new ApplicationException(((ExceptionInfo)result).Message), mcm);
#pragma warning disable 618
                return new ReturnMessage(result, null, 0, null, mcm);
#pragma warning restore 618
            }
            finally
            {   Monitor.Exit(this);
            }
        }

        private object InternalInternalInvoke(StoredCall call)
        {   if ((call.MethodName == "GetPublicKey") && (_callGetPublicKey == null))
                _callGetPublicKey = call;

            if (call.MethodName == "Login2")
                _callLogin = call;

            object result = null;
            try
            {   var before = DateTime.Now;

                var msgAttachment = AttachmentProcessorUtility.CreateAttachment(call, WorkspaceClient.PublicKey, WorkspaceClient.SessionKey);
                WorkspaceClient.ClientProxy.RequestSoapContext.Attachments.Add(msgAttachment);
                WorkspaceClient.ClientProxy.EntryPoint31(call.MethodName);

                string webServiceQueryId;
                result = AttachmentProcessorUtility.ProcessAttachment(WorkspaceClient.ClientProxy.ResponseSoapContext.Attachments, WorkspaceClient.SessionKey, out webServiceQueryId);

                var elapsedTime = DateTime.Now - before;
                Log.Info("Call to server: " + call.MethodName + " " + elapsedTime + " WebServiceQueryId: " + webServiceQueryId);
            }
            finally
            {   if (WorkspaceClient.ClientProxy.RequestSoapContext != null)
                    WorkspaceClient.ClientProxy.RequestSoapContext.Attachments.Clear();

                if (WorkspaceClient.ClientProxy.ResponseSoapContext != null)
                    WorkspaceClient.ClientProxy.ResponseSoapContext.Attachments.Clear();
            }

            return result;
        }
    }
}
