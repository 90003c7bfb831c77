/*
 * Main window that holds the view manager, message and help objects for its lifetime. Prism event
 * subscriptions keep only weak references by default, so these fields keep their handlers alive.
 * The help command publishes ShowHelpEvent with the current view's help id, which BrowserHelp then
 * opens.
 */
using System.Windows;
using System.Windows.Input;
using Browser.Infrastructure;
using Microsoft.Practices.Prism.Events;
using Browser.Properties;
using log4net.Util;
using System.Reflection;
using log4net.Config;
using log4net;

namespace Browser
{
    public partial class Shell : Window
    {
        private UserMessages _userMessages;
        private ModuleManager _viewManager;
        private BrowserHelp _browserHelp;
        private IEventAggregator _eventAggregator;

        public Shell(ModuleManager viewManager, UserMessages userMessages, BrowserHelp browserHelp, IEventAggregator eventAggregator)
        {
            _eventAggregator = eventAggregator;
            _browserHelp = browserHelp;
            _userMessages = userMessages;
            _viewManager = viewManager;
            InitializeComponent();
        }

        private void Window_Help_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            _eventAggregator.GetEvent<ShowHelpEvent>().Publish(_viewManager.CurrentHelpId);
        }
    }
}
