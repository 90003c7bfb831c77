using System.Windows;

namespace keyword_search_new
{
    public partial class App : Application
    {
    }
}
