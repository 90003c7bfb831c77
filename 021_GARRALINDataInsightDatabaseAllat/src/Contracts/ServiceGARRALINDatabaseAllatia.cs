/*
 * A single-instance WCF service that sits in front of a database object, a dispatcher and a
 * mnemonic-preference accessor. LoadSeries turns incoming series DTOs into a TimeSeriesCollection,
 * filling missing attributes through the translators, and passes it to the database on the
 * dispatcher thread. ShowDatabase takes the same dispatcher route. The mnemonic-preference calls
 * are forwarded to the accessor. Failures are returned inside result objects rather than thrown,
 * except in ShowDatabase, which discards them.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.Windows.Threading;
using GARRALIN.DataInsight.Database.Allatia.Translators;

namespace GARRALIN.DataInsight.Database.Allatia.Contracts
{
    /// <summary>
    /// One instance serves every call. With UseSynchronizationContext off, operations run on WCF
    /// threads rather than the UI context, so database calls go through _dispatcher explicitly.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, UseSynchronizationContext = false)]
    public class ServiceGARRALINDatabaseAllatia : IServiceGARRALINDatabaseAllatia
    {
        private readonly Db _database;
        private readonly Dispatcher _dispatcher;
        private readonly IMagellanContextAccessor _contextAccessor;

        public ServiceGARRALINDatabaseAllatia(Db database, Dispatcher dispatcher, IMagellanContextAccessor contextAccessor)
        {
            _database = database;
            _dispatcher = dispatcher;
            _contextAccessor = contextAccessor;
        }

        /// <summary>
        /// Returns the current local time in ticks and uses none of the injected collaborators.
        /// </summary>
        public long Test()
        {
            return DateTime.Now.Ticks;
        }

        /// <summary>
        /// result.Exception ends up holding either the Exception that SeriesLoaded returns or one
        /// thrown during conversion or dispatch. The caller sees both kinds of failure through the
        /// same field.
        /// </summary>
        public ImportToEViewsResult LoadSeries(IList<EViewsTimeSeriesDTO> series)
        {
            ImportToEViewsResult result = new ImportToEViewsResult();
            try
            {
                ITimeSeriesCollection tscol = GetTimeSeriesInformation(series);

                // The database is called on the dispatcher thread; Invoke blocks until
                // SeriesLoaded returns. On that thread itself the call is made directly, as Invoke
                // would (Mono's Dispatcher.Invoke is not implemented).
                result.Exception = _dispatcher.CheckAccess()
                    ? _database.SeriesLoaded(tscol)
                    : _dispatcher.Invoke(new SeriesLoadedDelegate(_database.SeriesLoaded), new object[] { tscol }) as Exception;
            }
            catch (Exception ex)
            {
                // This also catches the validation error GetTimeSeriesInformation throws for a
                // null or empty list, and an InvalidCastException when Attributes is not a
                // Dictionary.
                result.Exception = ex;
            }

            return result;
        }

        /// <summary>
        /// Any exception is discarded, so a caller cannot tell a failed Show from a successful one.
        /// </summary>
        public void ShowDatabase()
        {
            try
            {
                if (_dispatcher.CheckAccess())
                    _database.Show();
                else
                    _dispatcher.Invoke(new ShowDatabaseDelegate(_database.Show));
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Failures come back two ways: a non-null ExceptionInformation from the accessor fills
        /// ErrorMessage, and a thrown exception fills Exception. Both are set through the
        /// AllatiaContextAccessResult base type.
        /// </summary>
        public AllatiaSetContextResult SetMnemonicPreference(MnemonicPreference mnemonicPreference)
        {
            AllatiaSetContextResult result = new AllatiaSetContextResult();

            try
            {
                GARRALIN.DataInsight.Database.Allatia.Magellan.ExceptionInformation exceptionInformation = _contextAccessor.SetMnemonicPreference(mnemonicPreference);

                if (exceptionInformation != null)
                {
                    ((AllatiaContextAccessResult)result).ErrorMessage = exceptionInformation.Message;
                }
            }
            catch (Exception exception)
            {
                ((AllatiaContextAccessResult)result).Exception = exception;
            }

            return result;
        }

        public AllatiaGetContextResult GetMnemonicPreference()
        {
            AllatiaGetContextResult result = new AllatiaGetContextResult();

            try
            {
                MnemonicPreference? mnemonicPreference;
                GARRALIN.DataInsight.Database.Allatia.Magellan.ExceptionInformation exceptionInformation = _contextAccessor.GetMnemonicPreference(out mnemonicPreference);

                if (exceptionInformation != null)
                {
                    ((AllatiaContextAccessResult)result).ErrorMessage = exceptionInformation.Message;
                }

                // This is assigned even after an error message was set, so a failed read still
                // carries whatever the accessor wrote to the out value, which may be null.
                result.MnemonicPreference = mnemonicPreference;
            }
            catch (Exception exception)
            {
                ((AllatiaContextAccessResult)result).Exception = exception;
            }

            return result;
        }

        /// <summary>
        /// Mutates each DTO's own Attributes dictionary before flattening it into a two-dimensional
        /// array. Attributes must really be a Dictionary&lt;string, object&gt;, or the casts throw.
        /// </summary>
        private ITimeSeriesCollection GetTimeSeriesInformation(IList<EViewsTimeSeriesDTO> ts)
        {
            if (ts == null || ts.Count == 0)
            {
                throw new Exception("There is no timeseries to import!");
            }

            IList<EViewsTimeSeries> result = null;

            result = new List<EViewsTimeSeries>(ts.Count);

            for (int i=0; i<ts.Count; i++)
            {
                EViewsTimeSeriesDTO ets = ts[i];
                // Freq is only considered when a frequency code exists. For example, "MONT"
                // translates to "M", while an unknown code gives null, and that null is still
                // stored.
                if (ets.FrequencyCode.IsNotBlank())
                    SetAttributeIfNecessary((Dictionary<string, object>)ets.Attributes, EViewsTimeSeriesAttribute.Freq.ToString(), FrequencyTranslator.ToEViews(ets.FrequencyCode));
                // Conversion and distribution are always offered. Unknown ids become "default";
                // for example, ConversionId 2 gives "sum" and DistributionId 7 gives "linear".
                SetAttributeIfNecessary((Dictionary<string, object>)ets.Attributes, EViewsTimeSeriesAttribute.Convert_HiLo.ToString(), ConversionTranslator.ToEViewsHiLo(ets.ConversionId));
                SetAttributeIfNecessary((Dictionary<string, object>)ets.Attributes, EViewsTimeSeriesAttribute.Convert_LoHi.ToString(), DistributionTranslator.ToEViewsLoHi(ets.DistributionId));
                if (ets.Sources != null)
                {
                    // Sources are joined with "; ", so ["A", "B"] becomes "A; B". An empty list
                    // yields an empty string.
                    SetAttributeIfNecessary((Dictionary<string, object>)ets.Attributes, EViewsTimeSeriesAttribute.Source.ToString(), string.Join("; ", ets.Sources));
                }
                if (ets.SeriesBanks != null)
                {
                    SetAttributeIfNecessary((Dictionary<string, object>)ets.Attributes, EViewsTimeSeriesCustomAttribute.Banks.ToString(), string.Join("; ", ets.SeriesBanks));
                }

                // Values stay null, so only identity and attributes are handed to SeriesLoaded.
                EViewsTimeSeries tstmp = new EViewsTimeSeries()
                {
                    ObjectId = ets.EViewsId,
                    Attributes = (object[,])((Dictionary<string, object>)ets.Attributes).ToBiArray(),
                    Values = null,
                    SeriesType = ets.SeriesType
                };

                result.Add(tstmp);
            }

            return new TimeSeriesCollection(result);
        }

        /// <summary>
        /// Existing keys are never overwritten, so attributes the caller supplied take precedence
        /// over translated ones. A blank key is ignored, but a null value is stored.
        /// </summary>
        private void SetAttributeIfNecessary(IDictionary<string, object> attributes, string key, object value)
        {
            if (key.IsNotBlank())
            {
                if (attributes.ContainsKey(key) == false)
                {
                    attributes[key] = value;
                }
            }
        }
    }
}
