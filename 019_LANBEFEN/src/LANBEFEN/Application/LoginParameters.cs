/*
 * Serializable holder for login values: credentials, billing code, application, client version,
 * three flags, a session key and a timeout. Apart from sessionKeyForXml, which presents the
 * session key as a SessionKeyClass, each member is a plain property over a private field.
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;

namespace LANBEFEN.Application
{
	[Serializable()]
	public class LoginParameters
	{
		private string m_username;
		private string m_password;
		private string m_billingCode;
		private string m_application;
		private int    m_clientVersion;
		private bool   m_trace;
		private bool   m_profile;
		private bool   m_messaging;
		private DI.Classes.SessionKey m_key;
		/// <summary>
		/// This initializer is the only place the timeout is set to -1, because
		/// default_initialization does not reset it. Neither default_initialization nor the
		/// constructor sets m_key.
		/// </summary>
		private int    m_timeout = -1;

		void default_initialization()
		{
			m_username = "";
			m_password = "";
			m_billingCode = "";
			m_clientVersion = 0;
			m_application = "";
			m_trace = false;
			m_profile = false;
			m_messaging = false;
		}

		public LoginParameters()
		{
			default_initialization();
		}

		public string username
		{
			get { return m_username; }
			set { m_username = value; }
		}
	
		public string password
		{
			get { return m_password; }
			set { m_password = value; }
		}
				
		public string billingCode
		{
			get { return m_billingCode; }
			set { m_billingCode = value; }
		}

		public string application
		{
			get { return m_application; }
			set { m_application = value; }
		}
		
		public int clientVersion
		{
			get { return m_clientVersion; }
			set { m_clientVersion = value; }
		}
		
		public bool trace
		{
			get { return m_trace; }
			set { m_trace = value; }
		}
		
		public bool profile
		{
			get { return m_profile; }
			set { m_profile = value; }
		}
		
		public bool messaging
		{
			get { return m_messaging; }
			set { m_messaging = value; }
		}
		
		public DI.Classes.SessionKey sessionKey
		{
			get { return m_key; }
			set { m_key = value; }
		}

		public DI.Classes.SessionKeyClass sessionKeyForXml
		{
			// Builds a new SessionKeyClass from the current key and iv on each read, so
			// reassigning fields of the returned object leaves m_key unchanged.
			get { return new DI.Classes.SessionKeyClass(sessionKey.key, sessionKey.iv); }
			set { 
				// A null value is ignored. Otherwise iv and key are copied into the existing m_key
				// rather than replacing it.
				if (value != null) {
				    m_key.iv     = value.iv;
					m_key.key    = value.key;
				}
			}
		}

		public int timeout
		{
			get { return m_timeout; }
			set { m_timeout = value; }
		}
	}
}
