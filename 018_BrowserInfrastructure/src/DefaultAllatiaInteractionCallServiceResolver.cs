/*
 * Handles proxy aborts by publishing a user-facing connection message when the EViews endpoint
 * cannot be reached, and rethrowing every other failure.
 */
using System;
using System.ServiceModel;

using Microsoft.Practices.Prism.Events;

namespace Browser.Infrastructure
{
	public class DefaultAllatiaInteractionCallServiceResolver : IAllatiaInteractionCallServiceResolver
	{
		private IEventAggregator _eventAggregator;

		public DefaultAllatiaInteractionCallServiceResolver(IEventAggregator eventAggregator)
		{
			_eventAggregator = eventAggregator;
		}

		public void OnAbort(Exception ex)
		{
			// Exact type comparison, so exceptions derived from EndpointNotFoundException are
			// rethrown rather than published.
			if (ex.GetType() == typeof(EndpointNotFoundException))
			{
				_eventAggregator
				.GetEvent<EViewsConnectionProblemMessageEvent>()
				.Publish("Could not connect to Contoso Economics Database in EViews.\nPlease make sure that Contoso Economics Database is opened and Browse clicked in EViews.");
				return;
			}

			throw ex;
		}
	}
}
