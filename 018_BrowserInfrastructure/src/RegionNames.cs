/*
 * Shared region names used to register and locate UI regions.
 */
namespace Browser.Infrastructure
{
	public class RegionNames
	{
		public static string ToolBarRegion = "ToolBarRegion";
		public static string SearchRegion = "SearchRegion";
	}
}
