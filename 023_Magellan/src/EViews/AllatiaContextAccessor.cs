/*
 * Wraps the Allatia database service so that reading and writing the mnemonic preference never
 * reports failure to the caller. Every result the service returns is checked, and its error
 * message and exception message are published through the Prism event aggregator.
 * GetMnemonicPreference falls back to Mnemonic when no result or no value comes back.
 */
using Browser.Infrastructure;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using Microsoft.Practices.Prism.Events;

namespace Magellan.EViews
{
    /// <summary>
    /// Problems reported by the service are published as AllatiaContextAccessProblemMessageEvent rather
    /// than thrown.
    /// </summary>
    public class AllatiaContextAccessor : IAllatiaContextAccessor
    {
        private readonly IServiceGARRALINDatabaseAllatia _service;
        private readonly IEventAggregator _eventAggregator;

        public AllatiaContextAccessor(IServiceGARRALINDatabaseAllatia service, IEventAggregator eventAggregator)
        {
            _service = service;
            _eventAggregator = eventAggregator;
        }

        public void SetMnemonicPreference(MnemonicPreference mnemonicPreference)
        {
            var result = _service.SetMnemonicPreference(mnemonicPreference);
            if (result != null)
            {
                PublishEventOnError(result);
            }
        }

        public MnemonicPreference GetMnemonicPreference()
        {
            // Fallback returned when the service gives no result, or a result whose preference is
            // null.
            var mnemonicPreference = MnemonicPreference.Mnemonic;
            var result = _service.GetMnemonicPreference();

            if (result != null)
            {
                PublishEventOnError(result);
                if (result.MnemonicPreference != null)
                    mnemonicPreference = result.MnemonicPreference.Value;
            }

            return mnemonicPreference;
        }

        /// <summary>
        /// The error message and the exception are checked separately, so one result carrying both
        /// produces two published events.
        /// </summary>
        private void PublishEventOnError(AllatiaContextAccessResult result)
        {
            if (result.ErrorMessage != null)
            {
                _eventAggregator.GetEvent<AllatiaContextAccessProblemMessageEvent>().Publish(result.ErrorMessage);
            }
            if (result.Exception != null)
            {
                _eventAggregator.GetEvent<AllatiaContextAccessProblemMessageEvent>().Publish(result.Exception.Message);
            }
        }
    }
}
