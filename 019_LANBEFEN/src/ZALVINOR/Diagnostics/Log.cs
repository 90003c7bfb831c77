/*
 * Writes diagnostics to the Windows Application event log under a given source, and to text files
 * placed by the sLogFile path. When an event log write fails, WriteEntry falls back to WriteLine,
 * and WriteLine reports its own failures to the event log, so neither path lets a logging error
 * escape. Performance entries are dropped on both paths unless the performance flag was set at
 * construction, and logSearch writes only when the search flag was set. The formatErrorDescription
 * methods save the failing request to a file under an xml folder beside the log file and return
 * text naming the session, the process and the saved file. Every file-based method builds a
 * FileInfo from sLogFile, so it needs one of the longer constructors.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Xml;
using LANBEFEN.BaseClasses;

namespace ZALVINOR.Diagnostics
{
/*******************************************************************************
 * a log class that wraps the EventLog class
 ******************************************************************************/

	public class Log
	{
		// data members
		private EventLog eventLog1;
		/// <summary>
		/// Stays false with the one-argument constructor, so performance entries are then dropped
		/// by both WriteEntry and WriteLine.
		/// </summary>
		private bool bLogPerformanceData;
		private bool bLogSearches;
        /// <summary>
        /// WriteLine uses this as a path prefix, appending date text and ".log", while the other
        /// file methods use only its directory, and Release uses the exact path.
        /// </summary>
        private string sLogFile;

		/// <summary>
		/// Entries go to the "Application" log under the given source name; the constructor neither
		/// creates nor checks that source.
		/// </summary>
		public Log(string eventLogSourceName)
		{
			eventLog1 = new EventLog();

			eventLog1.Source = eventLogSourceName;
			eventLog1.Log = "Application";
			
		}

		/// <summary>
		/// Chains to the one-argument constructor, so the event log is configured before the file
		/// settings are stored.
		/// </summary>
		public Log(string eventLogSourceName, string logFileName, bool LogPerformanceData) : this(eventLogSourceName)
		{
            this.sLogFile = logFileName;
			this.bLogPerformanceData = LogPerformanceData;
		}

		public Log(string eventLogSourceName, string logFileName, bool LogPerformanceData, bool _bLogSearches) : 
			this(eventLogSourceName, logFileName, LogPerformanceData)
		{
			this.bLogSearches=_bLogSearches;
		}
        
        /// <summary>
        /// Recurses to the innermost exception before writing, so the output runs from root cause
        /// outward: for A wrapping B, B's block comes first. Each block is "[Type: Message]", an
        /// optional stack trace and a blank line. Any error while formatting is swallowed, keeping
        /// whatever was already written.
        /// </summary>
        private static void _generateXmlExceptionInner(Exception e,bool withStackTrace,StringWriter sw)
        {
            try
            {
                if (e.InnerException != null)
                {
                    _generateXmlExceptionInner(e.InnerException, withStackTrace,sw);
                }
                sw.WriteLine("[" + e.GetType() + ": " + e.Message + "]");
                if (withStackTrace)sw.WriteLine(e.StackTrace);
                sw.WriteLine();
            }
            catch { }
        }
        
        /// <summary>
        /// Returns plain text lines, not markup, built by the recursive helper into one
        /// StringWriter.
        /// </summary>
        public static string _generateXmlException(Exception e, bool withStackTrace)
        {
            StringWriter sw = new StringWriter();
            _generateXmlExceptionInner(e, withStackTrace, sw);
            sw.Close();
            return sw.ToString();
        }


		/// <summary>
		/// Includes stack traces.
		/// </summary>
		public static string _generateXmlException(Exception e)
		{
			return _generateXmlException(e, true);
		}

        private string _getTimeStamp()
        {
            DateTime now = DateTime.Now;
            // Parts are not zero-padded, so a time of 9:05:03 ends in "_9_5_3". Two calls within
            // the same second return the same text.
            return now.Year + "_" + now.Month + "_" + now.Day + "_" + now.Hour + "_" + now.Minute + "_" + now.Second;
        }

        /// <summary>
        /// Writes standard log (Event log) entry 
        /// </summary>
        /// <param name="description">Description of the event</param>
        /// <param name="type">Event type (EventLogEntryType)</param>
        /// <param name="MessageId">Event ID (EventLogMessages)</param>
        /// <param name="CategoryId">Event Category(EventLogCategories)</param>      
        public void WriteEntry(string description, System.Diagnostics.EventLogEntryType type, EventLogMessages MessageId, EventLogCategories CategoryId)
        {
            // Performance entries return here, before the length check or any write.
            if ((!this.bLogPerformanceData) && (CategoryId == EventLogCategories.Performance))	return;
            
            try
            {
                // Text over 32000 characters throws into the catch below, so the entry goes to the
                // file log under category "Exception" instead.
                if (description.Length > 32000) throw new ApplicationException("Event log message is too long (More than 32K characters).");
                // The enum values are cast to the int event ID and Int16 category that
                // EventLog.WriteEntry takes.
                eventLog1.WriteEntry(description, type, (int)MessageId, (Int16)CategoryId); 
            }
            catch (Exception err)
            {
                // A failure to write the event log falls back to the file log, and a failure there
                // is ignored. WriteLine reports its own failures straight to the event log, so
                // the calls do not loop back here.
                try
                {
                    string log = "EventLog Exception:" + err.Message + System.Environment.NewLine +
                                 "Parameters sent to the EventLog.WriteEntry:" + System.Environment.NewLine +
                                 "message: " + System.Environment.NewLine + description + System.Environment.NewLine +
                                 "type: " + type + System.Environment.NewLine +
                                 "eventID:" + (int)MessageId + System.Environment.NewLine +
                                 "category:" + (int)CategoryId;
                    WriteLine(log, "Exception");
                }
                catch {}
            }
        }
        /// <summary>
        /// Rename the current logs to be ready for a new log
        /// </summary>
        public void Release ()
        {
            // Locking on the Log type serialises Release across every instance in the process; the
            // writing methods do not take this lock.
            lock (typeof(Log))
            {
                // move the existing log file to a new one
                FileInfo fi = new FileInfo(sLogFile);
                // Renames the file in place with the timestamp as a prefix, so app.log becomes
                // "<timestamp>.app.log"; if the file does not exist, nothing happens.
                if (fi.Exists) File.Move(fi.FullName, fi.DirectoryName + "\\" + _getTimeStamp() + "." + fi.Name);
            }
        }
        /// <summary>
        /// Writes file log (File Log) entry
        /// </summary>
        /// <param name="message">log message</param>
        /// <param name="category">log category</param>

        public void WriteLine (string message, string category)
        {
            // Wraps the single message so both overloads share one formatting and failure path.
            WriteLine(new string[] { message }, category);
        }

        public void WriteLine (string[] messages, string category)
        {
            // Here the category is a string compared case-insensitively, so "performance" and
            // "Performance" are both dropped.
            if ((!this.bLogPerformanceData) && (category.ToUpper() == "PERFORMANCE")) return;
            // log directory is specified by "sLogFile" property
            FileInfo fi = new FileInfo(sLogFile + CommonUtilities.DateToString(System.DateTime.Now) + ".log");
            // One file per date value, named sLogFile followed by CommonUtilities.DateToString of
            // the current time and ".log"; a missing directory is created first.
            if( !Directory.Exists( fi.DirectoryName ) ) // add directory if it does not exist
            {
                Directory.CreateDirectory( fi.DirectoryName );
            }
            if (fi != null)
            {
                try 
                {                
                // Opens in append mode with FileShare.Write so other writers can keep the file
                // open; each message becomes "<now> <source> <category>:\t<message>".
                using (TextWriter w = TextWriter.Synchronized(new StreamWriter(fi.Open(FileMode.Append, FileAccess.Write, FileShare.Write))))
                {
                    foreach (string _message in messages)                   
                        w.WriteLine(System.DateTime.Now.ToString() + " " + eventLog1.Source + " " + category + ":\t" + _message);                 
                    w.Close();
                }
                }
                catch(Exception ex)
                {
                    // The report repeats every message with the same prefix, then the exception
                    // text with its stack trace, as a Warning in the Debug category; errors here
                    // are swallowed.
                    try
                    {
                        // prepare st message
                        StringWriter sw = new StringWriter();
                        sw.WriteLine("Error writing to log file of the following message:");
                        foreach (string _message in messages)
                            sw.WriteLine(System.DateTime.Now.ToString() + " " + eventLog1.Source + " " + category + ":\t" + _message);
                        sw.WriteLine("Exception occured:");
                        sw.WriteLine(_generateXmlException(ex));
                        sw.Close();
                        eventLog1.WriteEntry(sw.ToString(), EventLogEntryType.Warning, (int)EventLogMessages.Error, (Int16)EventLogCategories.Debug);
                    }
                    catch {}
                }
           }
        }

        

        /// <summary>
        /// The SessionId line comes first, then the current process ID, then the response text
        /// unchanged.
        /// </summary>
        public string formatDescription (string session_id, string response)
        {
            StringWriter description = new StringWriter();
            description.WriteLine("SessionId: " + session_id); // this needs to be specified first
            description.WriteLine("ProcessId: " + System.Diagnostics.Process.GetCurrentProcess().Id.ToString());
            description.WriteLine(response);
            description.Close();            
            return description.ToString();
        }

        /// <summary>
        /// Copies the request stream to a ".request.stream" file in 256-byte chunks until Read
        /// returns 0, then returns the request name, the formatDescription text and the saved path.
        /// </summary>
        public string formatErrorDescriptionDI(string session_id, string request_name, string response, Stream requestStream)
        {
            FileInfo fRequest = GetFileForRequest(session_id, "stream");
            using (Stream writeWriter = Stream.Synchronized(fRequest.Open(FileMode.Append, FileAccess.Write, FileShare.Write)))
            {
                int bufSize = 256;
                byte[] buffer = new byte[bufSize];
                int bytesSent = requestStream.Read(buffer, 0, bufSize);
                while (bytesSent > 0)
                {
                    writeWriter.Write(buffer, 0, bytesSent);
                    bytesSent = requestStream.Read(buffer, 0, bufSize);
                }
                // Closes the caller's stream, so it cannot be read again after this call.
                requestStream.Close();
                writeWriter.Close();
            }

            StringWriter description = new StringWriter();
            description.WriteLine("Request: " + request_name);
            description.WriteLine(formatDescription(session_id, response));            
            description.WriteLine("Request is stored as " + fRequest.FullName); 
            description.Close();            
            return description.ToString();
        }

        /// <summary>
        /// Appends the raw request text to a ".request.xml" file, then builds a description that
        /// starts with the name and type read from the request's root element.
        /// </summary>
        public string formatErrorDescription (string session_id, string request, string response)
        {
            // open file for writing the request
            FileInfo fRequest = GetFileForRequest(session_id,"xml");
            using (TextWriter requestWriter = TextWriter.Synchronized(new StreamWriter(fRequest.Open(FileMode.Append, FileAccess.Write, FileShare.Write))))
            {
                requestWriter.WriteLine(request);
                requestWriter.Close();
            }

            StringWriter description = new StringWriter();
            description.WriteLine(this.getRequestTypeAndNameLine (request));
            description.WriteLine(formatDescription(session_id,response));            
            description.WriteLine("Request is stored as " + fRequest.FullName);            
            description.Close();            
            return description.ToString();
        }

        private FileInfo GetFileForRequest(string session_id, string type)
        {
            FileInfo fi = new FileInfo(sLogFile);
            // Request files go in an "xml" folder beside the log file; for session "s1" and type
            // "xml" the name is "s1.<timestamp>.request.xml".
            string sErrorLogFile = fi.DirectoryName + @"\xml\";
            if (!Directory.Exists(sErrorLogFile)) Directory.CreateDirectory(sErrorLogFile);
            sErrorLogFile = sErrorLogFile + session_id + "." + _getTimeStamp() + ".request." + type;
            return new FileInfo(sErrorLogFile);
        }

        private string getRequestTypeAndNameLine (string request)
        {
            try 
            {
                // To get request type and request name we need to load the whole document and create an XML DOM.
                // This may be a performance hit, but there is no other way of doing that.
                XmlDocument doc = new XmlDocument();
                // LoadXml throws on malformed text, and the catch below turns that into an empty
                // line.
                doc.LoadXml(request);
                XmlElement documentElement = doc.DocumentElement;
                string requestTypeAndNameLine = "";
                // append request name
                requestTypeAndNameLine += "Request name: " + documentElement.Name + "\n";
                requestTypeAndNameLine += "Request type: ";

                // append request Type
                string stype = documentElement.GetAttribute("type");

                // GetAttribute returns "" for a missing attribute, so "action" is read only when
                // "type" is absent or empty; if both are missing, the line ends after "Request
                // type: ".
                if (string.IsNullOrEmpty(stype))
                {
                    stype = documentElement.GetAttribute("action");
                }
                requestTypeAndNameLine += stype;
                return requestTypeAndNameLine;
            }
            catch(Exception)
            {
                // if the request is not a valid XML then this function won't be able to extract type and name from it, so return empty string here
                return "";
            }
        }

        /// <summary>
        /// Writes the message to "&lt;session&gt;.&lt;timestamp&gt;.client.log" in the log file's
        /// directory. Unlike WriteLine, this does not create the directory. Calls for the same
        /// session within one second append to the same file.
        /// </summary>
        public void logClientError(string message, string session_id)
        {
            FileInfo fi = new FileInfo(sLogFile);
            string sErrorLogFile = fi.DirectoryName + "\\" + session_id + "." + _getTimeStamp() + ".client.log";            
            FileInfo fiClientLogFile = new FileInfo(sErrorLogFile);

            using (TextWriter w = TextWriter.Synchronized(new StreamWriter(fiClientLogFile.Open(FileMode.Append, FileAccess.Write, FileShare.Write))))
            {             
                w.WriteLine(message);
                w.Close();
            }
        }

		public void logSearch(string searchText) 
		{
			// When search logging is off, nothing happens; otherwise each search text is appended
			// as one line to searches.log beside the log file.
			if (bLogSearches) 
			{
				FileInfo fi = new FileInfo(sLogFile);
				string logFileForSearches = fi.DirectoryName + "\\searches.log";
				FileInfo fiClientLogFile = new FileInfo(logFileForSearches);
				using (TextWriter w = TextWriter.Synchronized(new StreamWriter(fiClientLogFile.Open(FileMode.Append, FileAccess.Write, FileShare.Write))))
				{             
					w.WriteLine(searchText);
					w.Close();
				}
			}
		}

        #region SaveStreamToFile
        /// <summary>
        /// Copies readStream to writeStream in 256-byte chunks until Read returns 0, then closes
        /// both streams, including the caller's.
        /// </summary>
        private void SaveStreamToFile(System.IO.Stream readStream, System.IO.Stream writeStream)
        {
            int bufSize = 256;
            byte[] buffer = new byte[bufSize];
            int bytesSent = readStream.Read(buffer, 0, bufSize);
            while (bytesSent > 0)
            {
                writeStream.Write(buffer, 0, bytesSent);
                bytesSent = readStream.Read(buffer, 0, bufSize);
            }
            readStream.Close();
            writeStream.Close();
        }
        #endregion
		
	}
    
    

}
