/*
 * Declares a view model contract that exposes a settable results model.
 */
using Browser.Infrastructure;
using Models;

namespace Results.ViewModels
{
    public interface IResultsViewModel2 : IViewModel
    {
        IResultsModel Results { get; set; }
    }
}
