/*
 * Opens the compiled help file at a topic whenever a ShowHelpEvent is published, using the event's
 * integer payload as the topic id. Any exception from the help call is swallowed.
 */
using Browser.Infrastructure;
using Microsoft.Practices.Prism.Events;
using System;
using System.Windows.Forms;

namespace Browser
{
	public class BrowserHelp
	{
		private const string helpfile = "GARRALINBrowser.chm";
		private readonly IEventAggregator _eventAggregator;

		public BrowserHelp(IEventAggregator eventAggregator)
		{
			_eventAggregator = eventAggregator;
			SubscribeToEvents();
		}

		private void SubscribeToEvents()
		{
			_eventAggregator.GetEvent<ShowHelpEvent>().Subscribe(ShowHelpAction);
		}

		private void ShowHelpAction(int id)
		{
			ShowHelp(id);
		}

		private static void ShowHelp(int id)
		{
			try
			{
				Help.ShowHelp(null, helpfile, HelpNavigator.TopicId, id.ToString());
			}
			catch (Exception)
			{
			}
		}
	}
}
