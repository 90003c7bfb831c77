/*
 * Extends the base view contract with sorting reset, list mode, details pane toggling, and setting
 * or storing column order.
 */
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using System.Collections.Generic;

namespace search_results
{
    public interface IResultsView : Browser.Infrastructure.IView
    {
        void ClearSorting();

        void ActivateListView();

        void ToggleVisibilityOfDetailsPane();

        void SetColumnsOrder(IList<TimeSeriesAttribute> columnsOrder);

        void StoreColumnsOrder();
    }
}
