/*
 * Serializable holder for an exception, kept as the string that Log._generateXmlException builds
 * from it, with an empty constructor so XmlSerializer can create it.
 */
using System;
using System.Xml.Serialization;
using System.Management;
using ZALVINOR.Diagnostics;

namespace DI.Classes
{
	[Serializable]
	public class ExceptionInfo
	{
		public string Message;

		public ExceptionInfo()
		{
			Message = null;
		}
		 
		public ExceptionInfo( Exception ex)
		{
			Message = ZALVINOR.Diagnostics.Log._generateXmlException(ex, true );
		}
	} // class ExceptionInfo
} // namespace
