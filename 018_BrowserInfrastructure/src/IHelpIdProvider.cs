/*
 * Lets a view or view model report its help topic id.
 */
namespace Browser.Infrastructure
{
	public interface IHelpIdProvider
	{
		int HelpId { get; }
	}
}
