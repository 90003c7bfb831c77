using System;
using System.Runtime.InteropServices;
using System.Web.Services.Protocols;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using GARRALIN.DataInsight.Database.Allatia.Magellan;
using GARRALIN.DataInsight.Database.Allatia.Translators;

namespace GARRALIN.DataInsight.Database.Allatia
{
    /// <summary>
    /// This class expects excel arrays, so it uses object and object[] instead of correct type, and converts the result instead of directly assignment (else you may get runtime error)
    /// If you prefer more straightforward object, you may create another inherited class or wrapper for it.
    /// </summary>
    public class MagellanObjectReader : IMagellanObjectReader
    {
        /// <summary>
        /// These HRESULT values are what the host receives for each non-OK series status; single
        /// reads throw them as COMException and batch reads wrap them in ErrorWrapper, so both
        /// paths must keep the same status-to-code mapping.
        /// </summary>
        private const int UpToDateErrorCode = -2147220480;
        private const int NotExistsErrorCode = -2147220491;
        private const int AmbiguousErrorCode = -2147220481;
        private const int UnsubscribedErrorCode = -2147219467;
        private const int OtherErrorCode = -2147220092;

        private readonly Service _service;
        private readonly ISettings _settings;
        private readonly ICredentials _credentials;
        private readonly IErrorHandler _errorHandler;
        private readonly IIdentityTranslator _identityTranslator;
        private readonly IAttributeTranslator _attributeTranslator;


        /// <summary>Instantiates a new object of <see cref="MagellanObjectReader" /> type</summary>
        /// <param name="service">An object of <see cref="Service" /> type</param>
        /// <param name="settings">An object of <see cref="ISettings" /> type</param>
        /// <param name="credentials">An object of <see cref="ICredentials" /> type</param>
        /// <param name="errorHandler">An object of <see cref="IErrorHandler" /> type</param>
        /// <param name="identityTranslator">An object of <see cref="IIdentityTranslator" /> type</param>
        /// <param name="attributeTranslator">An object of <see cref="IAttributeTranslator" /> type</param>
        public MagellanObjectReader(Service service, ISettings settings, ICredentials credentials, IErrorHandler errorHandler, IIdentityTranslator identityTranslator, IAttributeTranslator attributeTranslator)
        {
            _service = service;
            _settings = settings;
            _credentials = credentials;
            _errorHandler = errorHandler;
            _identityTranslator = identityTranslator;
            _attributeTranslator = attributeTranslator;
        }

        /// <summary>Gets the requested series from the server</summary>
        /// <param name="seriesId">An object of <see cref="SytanixSeriesIdForRefresh" /> type</param>
        /// <param name="startDate">Optional start date</param>
        /// <param name="endDate">Optional end date</param>
        /// <param name="attr">An output object with attributes</param>
        /// <param name="vals">An output object with values</param>
        /// <param name="ids">An output object with revisions</param>
        /// <param name="readValues">An input parameter indicating if the values need to be read</param>
        /// <returns>True if no errors were thrown, else False</returns>
        public bool GetOneSeries(SytanixSeriesIdForRefresh seriesId, DateTime? startDate, DateTime? endDate, out object attr, out object vals, out object ids, bool readValues)
        {
            // Outputs are cleared first so every early return leaves them null; ids is never
            // filled here.
            attr = null;
            vals = null;
            ids = null;

            SytanixRefreshResult[] results;

            try
            {
                // A single id is sent as a one-element batch so both single and batch reads share
                // one service call and its login handling.
                results = GetSeriesFromService(new[] { seriesId }, startDate, endDate, readValues);
            }
            catch (Exception ex)
            {
                // Failures of a single read are always handled silently; only the caller's
                // COMException signals a bad series.
                _errorHandler.HandleMagellanSeriesRefreshError(ex, true);
                return false;
            }

            // A null result means the login exception was absorbed by the error handler, and this
            // still counts as success with all outputs null.
            if (results == null || results.Length == 0)
            {
                return true;
            }

            var result = results[0];

            if (result.Status == SeriesStatus.Ok)
            {
                attr = _attributeTranslator.ToEViews(result.Series, result.SyncTime, startDate, endDate);

                if (readValues)
                {
                    // Values are only taken when requested, because the service was asked to skip
                    // observations otherwise.
                    vals = result.Observations.Vector;
                }
            }
            else
            {
                if (result.Status == SeriesStatus.UpToDate)
                {
                    // A series already up to date is reported to the host as an error code with an
                    // empty message, not as data.
                    throw new COMException(string.Empty, UpToDateErrorCode);
                }

                // Missing, mistyped, wrong-bank and invalid-mnemonic series all collapse into one
                // not-exists code.
                if (result.Status == SeriesStatus.NotExists
                    || result.Status == SeriesStatus.InvalidMnemonic
                    || result.Status == SeriesStatus.InvalidSeriesType
                    || result.Status == SeriesStatus.InvalidBank)
                {
                    // Only the not-exists code carries a message: the host-side name of the
                    // series, so the user can see which one failed.
                    throw new COMException(_identityTranslator.ToEViews(seriesId, false), NotExistsErrorCode);
                }

                if (result.Status == SeriesStatus.Ambiguous)
                {
                    throw new COMException(string.Empty, AmbiguousErrorCode);
                }

                if (result.Status == SeriesStatus.Unsubscribed)
                {
                    throw new COMException(string.Empty, UnsubscribedErrorCode);
                }

                // Any status not listed above, including ones added to the service later, falls
                // through to the generic code.
                throw new COMException(string.Empty, OtherErrorCode);
            }

            return true;
        }

        /// <summary>Gets the requested series from the server. Flags like IsAvailable will be ignored.</summary>
        /// <param name="seriesIds">An array of <see cref="SytanixSeriesIdForRefresh" /> type</param>
        /// <param name="startDate">Optional start date</param>
        /// <param name="endDate">Optional end date</param>
        /// <param name="attr">An output object with attributes</param>
        /// <param name="vals">An output object with values</param>
        /// <param name="ids">An output object with revisions</param>
        /// <param name="readValues">An input parameter indicating if the values need to be read</param>
        /// <returns>True if no errors were thrown, else False</returns>
        public bool GetManySeries(SytanixSeriesIdForRefresh[] seriesIds, DateTime? startDate, DateTime? endDate, out object[] attr, out object[] vals, out object[] ids, bool readValues)
        {
            // Batch refresh reports service failures silently.
            return GetManySeries(seriesIds, startDate, endDate, out attr, out vals, out ids, readValues, true);
        }

        /// <summary>Gets the requested series from the server</summary>
        /// <param name="seriesIds">An array of <see cref="SytanixSeriesIdForRefresh" /> type</param>
        /// <param name="startDate">Optional start date</param>
        /// <param name="endDate">Optional end date</param>
        /// <param name="attr">An output object with attributes</param>
        /// <param name="vals">An output object with values</param>
        /// <param name="ids">An output object with revisions</param>
        /// <param name="readValues">An input parameter indicating if the values need to be read</param>
        /// <returns>True if no errors were thrown, else False</returns>
        public bool GetImportedSeries(SytanixSeriesIdForRefresh[] seriesIds, DateTime? startDate, DateTime? endDate, out object[] attr, out object[] vals, out object[] ids, bool readValues)
        {
            // Imports pass silently as false so service failures are shown to the user, unlike
            // refreshes.
            return GetManySeries(seriesIds, startDate, endDate, out attr, out vals, out ids, readValues, false);
        }

        /// <summary>
        /// Output arrays are index-aligned with the results; a failed series leaves its slot in
        /// vals null and puts an ErrorWrapper in attr, so one bad series never aborts the batch.
        /// </summary>
        protected bool GetManySeries(SytanixSeriesIdForRefresh[] seriesIds, DateTime? startDate, DateTime? endDate, out object[] attr, out object[] vals, out object[] ids, bool readValues, bool silently)
        {
            attr = null;
            vals = null;
            ids = null;

            SytanixRefreshResult[] results;

            try
            {
                results = GetSeriesFromService(seriesIds, startDate, endDate, readValues);
            }
            catch (Exception ex)
            {
                _errorHandler.HandleMagellanSeriesRefreshError(ex, silently);
                return false;
            }

            // Null results mean a handled login failure; outputs stay null rather than empty
            // arrays.
            if (results == null)
            {
                return true;
            }

            // idTemp is returned as an array of nulls of the same length, because the host expects
            // all three outputs sized alike.
            var attrTemp = new object[results.Length];
            var valueTemp = new object[results.Length];
            var idTemp = new object[results.Length];

            for (var i = 0; i < results.Length; i++)
            {
                var result = results[i];
                if (result.Status == SeriesStatus.Ok)
                {
                    attrTemp[i] = _attributeTranslator.ToEViews(result.Series, result.SyncTime, startDate, endDate);

                    if (readValues)
                    {
                        valueTemp[i] = result.Observations.Vector;
                    }
                }
                else if (result.Status == SeriesStatus.UpToDate)
                {
                    // ErrorWrapper makes the element marshal to the host as an error value in that
                    // cell rather than as an object.
                    attrTemp[i] = new ErrorWrapper(UpToDateErrorCode);
                }
                else if (result.Status == SeriesStatus.NotExists
                    || result.Status == SeriesStatus.InvalidMnemonic
                    || result.Status == SeriesStatus.InvalidSeriesType
                    || result.Status == SeriesStatus.InvalidBank)
                {
                    attrTemp[i] = new ErrorWrapper(NotExistsErrorCode);
                }
                else if (result.Status == SeriesStatus.Ambiguous)
                {
                    attrTemp[i] = new ErrorWrapper(AmbiguousErrorCode);
                }
                else if (result.Status == SeriesStatus.Unsubscribed)
                {
                    attrTemp[i] = new ErrorWrapper(UnsubscribedErrorCode);
                }
                else
                {
                    attrTemp[i] = new ErrorWrapper(OtherErrorCode);
                }
            }

            attr = attrTemp;
            vals = valueTemp;
            ids = idTemp;

            return true;
        }

        #region Private methods

        private SytanixRefreshResult[] GetSeriesFromService(SytanixSeriesIdForRefresh[] seriesIds, DateTime? startDate, DateTime? endDate, bool readValues)
        {
            SytanixRefreshResult[] results = null;

            try
            {
                ExceptionInformation information;
                // The service takes a flag meaning attributes only, hence the negation of
                // readValues.
                results = _service.Refresh(
                    _credentials.Login,
                    _credentials.Password,
                    _settings.Application,
                    seriesIds,
                    !readValues,
                    startDate,
                    endDate,
                    out information);

                // Errors returned inside the response, not as a fault, are passed to the handler
                // before results are used.
                _errorHandler.HandleMagellanErrorInformation(information);
            }
            catch (SoapException ex)
            {
                // Login faults the handler recognises are swallowed and yield null results; any
                // other SOAP fault is rethrown to the caller.
                if (!_errorHandler.HandleLoginExceptions(ex))
                {
                    throw;
                }
            }

            return results;
        }

        #endregion
    }
}
