/*
 * Translates service failures into COMExceptions or message boxes. Login faults are recognised by
 * searching the message text for reason elements about an invalid user id or password, and they
 * end in one login COMException code. Other service errors, context failures and silent series
 * errors use a second code. A non-silent series error is shown in an error box instead of being
 * thrown.
 */
using System;
using System.Runtime.InteropServices;
using System.Web.Services.Protocols;
using GARRALIN.DataInsight.Database.Allatia.Magellan;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;
using MessageBox = System.Windows.Forms.MessageBox;

namespace GARRALIN.DataInsight.Database.Allatia
{
    public class ErrorHandler : IErrorHandler
    {
        /// <summary>
        /// Returns false for blank text or when neither pattern occurs; a match throws instead of
        /// returning.
        /// </summary>
        public bool HandleLoginErrorMessage(string message)
        {
            if (message.IsBlank())
                return false;
            const string pattern1 = "<reason>userid not valid</reason>";
            const string pattern2 = "<reason>password not valid</reason>";
            if (message.IndexOf(pattern1) < 0 && message.IndexOf(pattern2) < 0)
                return false;
            throw new COMException(string.Empty, -2147220688);
        }

        public bool HandleLoginExceptions(SoapException exception)
        {
            return HandleLoginErrorMessage(exception.Message);
        }

        public void HandleMagellanErrorInformation(ExceptionInformation information)
        {
            // A null information object means the call reported no error. Any message that is not
            // a login fault is thrown with the general code.
            if (information == null)
                return;

            if (!HandleLoginErrorMessage(information.Message))
                throw new COMException(information.Message, -2147219387);
        }

        public void HandleMagellanSeriesRefreshError(Exception exception, bool silently)
        {
            var message = "Problem occurred while getting series from the server.";
            if (exception.Message.IsNotBlank())
                message += "\n" + exception.Message;
            if (silently)
                throw new COMException(message, -2147219387);
            MessageBox.Show(message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        public void HandleMagellanGetContextError(Exception exception)
        {
            var message = "Problem occurred while getting context from server.";
            if (exception.Message.IsNotBlank())
                message += "\n" + exception.Message;
            throw new COMException(message, -2147219387);
        }
    }
}
