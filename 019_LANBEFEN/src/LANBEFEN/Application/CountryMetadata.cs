/*
 * Serializable set of public string fields for action, method, protocol, username, password,
 * application and page settings.
 */
using System;

namespace LANBEFEN.Application
{
	[Serializable()]
	public class CountryMetadata
	{
		public string action;
		public string method;
		public string protocol;
		public string username;
		public string password;
		public string application;
		public string url_page;

	}
}
