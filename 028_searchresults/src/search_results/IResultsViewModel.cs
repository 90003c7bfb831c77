/*
 * Describes the view model behind the results view: the results model, column visibility, Prism
 * delegate commands for user actions, busy and expansion flags, and methods that persist visible
 * columns and column order.
 */
using Microsoft.Practices.Prism.Commands;
using Models;
using Models.ResultsColumns;
using System.Collections.Generic;
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace search_results
{
    public interface IResultsViewModel : Browser.Infrastructure.IViewModel
    {
        IResultsModel Results { get; set; }

        bool IsExpanded { get; set; }

        /// <summary>
        /// Read-only here, so callers can change only the object it returns, not replace it.
        /// </summary>
        IColumnsVisibility Columns { get; }

        DelegateCommand BackToSearchCommand { get; set; }

        DelegateCommand ExportToEViewsCommand { get; set; }

        DelegateCommand SearchInResultsCommand { get; set; }

        DelegateCommand ClearSearchCommand { get; set; }

        DelegateCommand ExpandFiltersCommand { get; set; }

        DelegateCommand ResetFiltersCommand { get; set; }

        DelegateCommand SelectAllCommand { get; set; }

        DelegateCommand HelpCommand { get; set; }

        bool BusyIndicatorVisible { get; set; }

        bool Belrobex { get; set; }

        bool Galtavex { get; set; }

        void StoreVisibleColumns();

        /// <summary>
        /// Takes the order as a list of attributes, the same shape IResultsView.SetColumnsOrder
        /// accepts.
        /// </summary>
        void StoreColumnsOrder(IList<TimeSeriesAttribute> columnsOrder);
    }
}
