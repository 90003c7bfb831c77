using System;
using System.Text;
using System.Collections;
using System.Xml.Serialization;

namespace LANBEFEN.Application
{
	[Serializable()]
	public class TraceItem
	{
		public string message;
		public DateTime timestamp;

		public TraceItem() { }

		public TraceItem(string m) {
			message = m;
			// Local time; gaps computed from it can be off across a clock or daylight-saving
			// change.
			timestamp = System.DateTime.Now;
		}
	}
	
	/// <summary>
	/// Trace utility which Application uses for diagnostics.
	/// </summary>
	[Serializable()]
	public class Trace : ICloneable
	{								
		/// <summary>
		/// Makes each entry serialize as a TraceItem element.
		/// </summary>
		[ XmlElement(typeof(TraceItem)) ]
		public ArrayList m_trace;

		bool m_active;
		private string m_QueryId;
		
		/// <summary>
		/// Default Constructor
		/// </summary>
		public Trace()
		{
		}
	  
		/// <summary>
		/// 2-arg Constructor
		/// </summary>
		/// <param name="bActive">Whether traceing is 'on' in the initialized object.</param>
		public Trace(bool bActive)
		{
			m_active = bActive;
		}
		
		static string _getTimeStamp(DateTime dt)
		{
			string hour   = string.Format("{0:D2}", dt.Hour);
			string minute = string.Format("{0:D2}", dt.Minute);
			string second = string.Format("{0:D2}", dt.Second);
			string msec   = string.Format("{0:D3}", dt.Millisecond);

			// For example, 9:05:03.007 gives "09:05:03:007", with a colon before the milliseconds
			// rather than a dot.
			return hour+":"+minute+":"+second+":"+msec;
		}

		static string _getTimeStamp()
		{
			return _getTimeStamp(System.DateTime.Now);
		}

		/// <summary>
		/// Method: add
		/// </summary>
		/// <param name="s">Trace string to record.</param>
		public void add( string s )
		{
			// Inactive traces drop messages, and the default constructor leaves tracing inactive.
			// null messages are ignored.
			if ( active ) {
				if (s!=null) {
					
					if ( m_trace == null ) {
						m_trace           = new ArrayList();
					}
					
					m_trace.Add(new TraceItem(s));
				}
			}
		}

		/// <summary>
		/// Method: clear
		/// </summary>
		public void clear()
		{
			if ( count() > 0 )
				m_trace.Clear();
		}
		
		/// <summary>
		/// Method: count
		/// </summary>
		/// <returns>The number of trace entries.</returns>
		public int count()
		{
			int retval = 0;
			if ( m_trace != null ) {
				retval = m_trace.Count;
			}
			
			return retval;
		}
		
		/// <summary>
        /// Method: append another trace to this Trace instance
		/// </summary>
		/// <param name="trace"></param>
		public void append(Trace trace) {
			// An empty inactive trace takes nothing, as add would not. If the other trace is null
			// this throws, and if it is empty it adds nothing.
			if ( m_trace == null && active)
				m_trace = new ArrayList();
			if ( m_trace != null) {
				IEnumerator ie = trace.GetEnumerator();
				if ( ie != null ) {
					while( ie.MoveNext() )
						m_trace.Add(((TraceItem)ie.Current));
				}
			}
		}
		
		/// <summary>
		/// Method: GetEnumerator
		/// </summary>
		/// <returns>Enumerator type variable made from the current Trace object's ArrayList</returns>
		public IEnumerator GetEnumerator()
		{
			if ( m_trace != null ) {
				return m_trace.GetEnumerator();
			}
			else {
				// Callers must check for null; there is no empty enumerator.
				return null;
			}
		}

		/// <summary>
        /// Method: active
		/// </summary>
		public bool active
		{
			set	{ m_active = value; }
			get	{ return m_active; }
		}

        /// <summary>
        /// Method: QueryId
        /// </summary>
        public string QueryId
        {
            get { return m_QueryId; }
            set { m_QueryId = value; }
        }


		private string fmtTimeSpan(TimeSpan t_span)
		{
			string TimeStamp;
			int	   iDot;

			TimeStamp = t_span.ToString();
			iDot =	TimeStamp.IndexOf(".");
			if (iDot < 0) {
				TimeStamp = TimeStamp + ".00";
			}
			else {
				// Keeps two fractional digits. For example, "00:00:01.2345678" becomes
				// "00:00:01.23", and "00:00:05" becomes "00:00:05.00".
				TimeStamp = TimeStamp + "00";
				TimeStamp = TimeStamp.Substring(0,iDot+3);
			}

			return TimeStamp;
		}
		
		/// <summary>
        /// Method: toXMLString - use the FeeCalc schema for trace return info.
		/// </summary>
		/// <returns>A String containing the trace in an xml structure.</returns>
		public string toXMLString()
		{
		 	string response = null;
			 
			try {
				if ( count() > 0 )
				{
					response = "<trace>";
					bool beforeFirst = true;
					// This starting value is never used, because the first item always writes a
					// zero gap.
					DateTime LastTimeStamp = System.DateTime.Now;
					foreach (TraceItem I in m_trace)
					{
						if (I != null)
						{
							string CurrentTimeStamp = _getTimeStamp(I.timestamp);
							if (beforeFirst) {
								CurrentTimeStamp += " 00:00:00.00";
							} else {
								TimeSpan t_span;

								// Each entry shows the time since the previous entry, not since
								// the start.
								t_span = I.timestamp - LastTimeStamp;
								CurrentTimeStamp = CurrentTimeStamp + " " + fmtTimeSpan(t_span);
							}

							LastTimeStamp = I.timestamp;

							CurrentTimeStamp = CurrentTimeStamp + " " + System.Security.SecurityElement.Escape(I.message);
							// Messages are escaped so that characters such as < or & keep the
							// XML valid.
							response += "<t>" + CurrentTimeStamp + "</t>";

							beforeFirst = false;
						}
					}

					response += "</trace>";			
				}
			}
			catch {};
			
			return response;
		}

		/// <summary>
        /// Method: toLogEntry - prep the trace object content for logging as a string
		/// </summary>
		/// <returns></returns>
		public string toLogEntry() {
			return toLogEntry(false);
		}

        /// <summary>
        /// Method: toLogEntry
        /// </summary>
        /// <param name="bIndent"></param>
        /// <returns></returns>
        public string toLogEntry(bool bIndent) {

			StringBuilder sb = new StringBuilder();

			try {
				if ( count() > 0 ) {
					bool beforeFirst = true;
					DateTime LastTimeStamp = System.DateTime.Now;
					foreach (TraceItem I in m_trace)
					{
						if (I != null) {
							if (!beforeFirst) {
                                sb.Append(Environment.NewLine);
							} 

							if ( bIndent ) {
								sb.Append('\t');
							}
						
							sb.Append(_getTimeStamp(I.timestamp));

							if (beforeFirst) {
								sb.Append(' ');
								// Writes 0 for the first entry. Later gaps are in milliseconds
								// rather than the formatted span used by toXMLString.
								sb.Append((new System.TimeSpan(0)).TotalMilliseconds);
							} else {
								TimeSpan t_span;

								t_span = I.timestamp - LastTimeStamp;
								sb.Append(' ');
								sb.Append(t_span.TotalMilliseconds);
							}

							LastTimeStamp = I.timestamp;

							sb.Append(' ');
							sb.Append(I.message);

							beforeFirst = false;
						}
					}
				}
			}
			catch{};
		
			return sb.ToString();
		}
		
		public object Clone() {
			// QueryId is not copied. The list is copied shallowly, so the TraceItem objects are
			// shared with the original.
			Trace response  = new Trace();
			response.m_active = m_active;
			response.m_trace =  m_trace != null ? (ArrayList)m_trace.Clone() : null;
			
			return (object)response;
		}
	}
}
