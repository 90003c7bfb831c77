/*
 * Numeric help topic ids; Default and BrowserSearch share the value 1000.
 */
namespace Browser.Infrastructure
{
	public class HelpIds
	{
		public static int Default = 1000;
		public static int BrowserSearch = 1000;
		public static int BrowserResults = 1001;
	}
}
