/*
 * Turns an exception into two display strings: its message, and details made of the inner
 * exception's message followed by the stack trace.
 */
using System;

namespace ExcepptionBox
{
    public class ExceptionViewModel
    {
        public ExceptionViewModel(Exception ex)
        {
            Message = string.Empty;
            Details = string.Empty;
            if(ex != null)
            {
                Message = ex.Message;

                if (ex.InnerException != null)
                {
                    Details = ex.InnerException.Message;                    
                }
                // The line break is added only when an inner message exists, so the details never
                // begin with an empty line.
                if (!String.IsNullOrEmpty(Details))
                {
                    Details += System.Environment.NewLine;
                }
                Details += ex.StackTrace;
            }
        }

        public string Message { get; set; }
        public string Details { get; set; }
    }
}
