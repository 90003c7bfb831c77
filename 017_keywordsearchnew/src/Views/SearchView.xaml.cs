using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using Browser.Infrastructure;
using keyword_search_new.ViewModels;
using Models.Classification;

namespace keyword_search_new.Views
{
    /// <summary>
    /// The keyword search screen: keyword box, classification trees and series-type boxes bound
    /// to the search view model, with the selection summary beside them.
    /// </summary>
    public partial class SearchView : UserControl, ISearchView
    {
        public SearchView()
        {
            InitializeComponent();
        }

        public IViewModel ViewModel
        {
            get { return (IViewModel)DataContext; }
            set { DataContext = value; }
        }

        private ISearchViewModel Model
        {
            get { return (ISearchViewModel)DataContext; }
        }

        public void SetRtfDocument(List<Inline> inlines)
        {
            tbSelections.Inlines.Clear();
            tbSelections.Inlines.AddRange(inlines);
        }

        private void ViewLoaded(object sender, RoutedEventArgs e)
        {
            Model.SetDefaultValues();
        }

        private void KeywordGotFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            Model.UserEnteredKeyword();
        }

        private void KeywordLostFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            Model.UserLeftKeyword();
        }

        /// <summary>An opened tree is narrowed to the nodes the other trees' selections leave.</summary>
        private void TreeExpanded(object sender, RoutedEventArgs e)
        {
            if (e.OriginalSource != sender)
                return;
            Model.UpdateVisibility(new UpdateClassificationVisibilityRequest
            {
                Classification = (ClassificationName)((FrameworkElement)sender).Tag
            });
        }
    }
}
