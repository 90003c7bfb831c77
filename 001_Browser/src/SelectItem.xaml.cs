using System.Windows.Controls;

namespace Models.SearchBrowser
{
    /// <summary>
    /// The first view of the search region, shown while the modules load, until the search
    /// module brings its own view forward.
    /// </summary>
    public partial class SelectItem : UserControl
    {
        public SelectItem()
        {
            InitializeComponent();
        }
    }
}
