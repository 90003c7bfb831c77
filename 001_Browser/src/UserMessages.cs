/*
 * Turns user-facing event-aggregator events into modal message boxes, one handler per subscribed
 * event, each with its own fixed caption and icon. Events that carry a string show that string as
 * the message. The bool-payload events ignore their argument and show a fixed text.
 * MessageBox.Show blocks until the user confirms, so with Prism's default publisher-thread
 * delivery the publishing code waits on the dialog.
 */
using System;
using System.Windows;
using Browser.Infrastructure;
using Microsoft.Practices.Prism.Events;

namespace Browser
{
    public class UserMessages
    {
        private IEventAggregator _eventAggregator;

        public UserMessages(IEventAggregator eventAggregator)
        {
            _eventAggregator = eventAggregator;
            
            SubscribeToEvents();
        }

        private void SubscribeToEvents()
        {
            _eventAggregator.GetEvent<SearchWithoutResultsMessageEvent>().Subscribe(Message_SearchWithoutResultsEvent);
            _eventAggregator.GetEvent<NoSeriesSelectedMessageEvent>().Subscribe(Message_NoSeriesSelectedEvent);
            _eventAggregator.GetEvent<EViewsConnectionProblemMessageEvent>().Subscribe(Message_EViewsConnectionProblemEvent);
            _eventAggregator.GetEvent<ImportToEViewsProblemMessageEvent>().Subscribe(Message_ImportToEViewsProblemEvent);
            _eventAggregator.GetEvent<AllatiaContextAccessProblemMessageEvent>().Subscribe(Message_AllatiaContextAccessProblemEvent);
        }

        private void Message_AllatiaContextAccessProblemEvent(string message)
        {
            MessageBox.Show(message, "Error while accessing context in EViews", MessageBoxButton.OK, MessageBoxImage.Error);
        }

        private void Message_ImportToEViewsProblemEvent(string message)
        {
            MessageBox.Show(message, "Error while importing series to EViews", MessageBoxButton.OK, MessageBoxImage.Error);
        }

        private void Message_EViewsConnectionProblemEvent(string message)
        {
            MessageBox.Show(message, "EViews connection problem", MessageBoxButton.OK, MessageBoxImage.Error);
        }

        /// <summary>
        /// The boolean payload only signals the event; its value does not change the message.
        /// </summary>
        private void Message_NoSeriesSelectedEvent(bool obj)
        {
            MessageBox.Show("Please select any series", "No Series Selected", MessageBoxButton.OK, MessageBoxImage.Information);
        }

        private void Message_SearchWithoutResultsEvent(bool obj)
        {
            MessageBox.Show("Your search leads to an empty result.", "No Results", MessageBoxButton.OK, MessageBoxImage.Information);
        }
    }
}
