/*
 * Pair of interfaces linking a view and its view model both ways.
 */
namespace Browser.Infrastructure
{
	public interface IViewModel
	{
		IView View { get; set; }
	}


	public interface IView
	{
		IViewModel ViewModel { get; set; }
	}
}
