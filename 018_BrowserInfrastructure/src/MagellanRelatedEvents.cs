/*
 * Prism event types used to pass results, busy state, help requests and user messages between
 * loosely coupled components. Each class only fixes the payload type: string events carry message
 * text, int carries a help id, and the bool events carry a flag. Subscribers obtain them through
 * IEventAggregator.GetEvent.
 */
using Microsoft.Practices.Prism.Events;
using Models;

namespace Browser.Infrastructure
{
	public class ShowResultsEvent : CompositePresentationEvent<IResultsModel>
	{
	}

	public class BackToSearchEvent : CompositePresentationEvent<bool>
	{
	}

	public class BusyIndicatorEvent : CompositePresentationEvent<BusyIndicatorEventArgs>
	{
	}

	public class BusyIndicatorForResultsEvent : CompositePresentationEvent<BusyIndicatorEventArgs>
	{
	}

	/// <summary>
	/// Payload for both busy indicator events: the on or off flag plus the operation text.
	/// </summary>
	public class BusyIndicatorEventArgs
	{
		public bool IamBusy { get; set; }
		public string Operation { get; set; }
	}

	public class SearchWithoutResultsMessageEvent : CompositePresentationEvent<bool>
	{
	}

	public class NoSeriesSelectedMessageEvent : CompositePresentationEvent<bool>
	{
	}

	public class EViewsConnectionProblemMessageEvent : CompositePresentationEvent<string>
	{
	}

	public class ImportToEViewsProblemMessageEvent : CompositePresentationEvent<string>
	{
	}

	public class AllatiaContextAccessProblemMessageEvent : CompositePresentationEvent<string>
	{
	}


	public class ShowHelpEvent : CompositePresentationEvent<int>
	{
	}
}
