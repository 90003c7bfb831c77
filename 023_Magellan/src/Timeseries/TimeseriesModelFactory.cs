/*
 * Converts raw series objects into ITimeseriesModel instances resolved from the Unity container,
 * filling one attribute at a time from the series metadata. BuildFromObj filters by runtime type,
 * and Build rejects unloaded or incomplete series before filling ids, names, dictionary-decoded
 * attributes and dates. Names and mnemonics come from the shared ITimeseriesNameBuilder, asked
 * once with the profile's preference and once for each fixed variant. Many readers catch
 * exceptions, log them and return an empty or default value, so a failed lookup affects one
 * attribute instead of the whole model.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using log4net;
using LANBEFEN.Timeseries;
using Models;
using Models.Timeseries;
using Models.Profile;
using LANBEFEN.Persistence.Navigation;
using Magellan.Dictionaries;
using Magellan.Timeseries.AttributesDecode;
using Models.Timeseries.Attributes;
using Microsoft.Practices.Unity;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using Magellan.EViews;

namespace Magellan.Timeseries
{
    using Timeseries = LANBEFEN.Timeseries.Timeseries;

    public class TimeseriesModelFactory : ITimeseriesModelFactory
    {
        /// <summary>
        /// One logger for the class, named after TimeseriesModelFactory, records the lookup
        /// failures that the attribute readers swallow.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        protected readonly IUnityContainer _container;
        protected readonly IDictionariesProvider _dictProvider;
        protected readonly ITimeseriesNameBuilder _timeseriesNameBuilder;
        /// <summary>
        /// This field is not readonly, and its MnemonicPreference is read on every Build, so the
        /// primary name follows the profile's current setting.
        /// </summary>
        protected IUserProfileModel _profile;

        public TimeseriesModelFactory(IUnityContainer container, IUserProfileModel profile, IAllatiaContextAccessor contextAccessor)
        {
            _profile = profile;
            _container = container;
            // Both collaborators are resolved once here and shared by all models this factory
            // builds.
            _dictProvider = _container.Resolve<IDictionariesProvider>();
            _timeseriesNameBuilder = _container.Resolve<ITimeseriesNameBuilder>();
        }

        /// <summary>
        /// Uses exact type equality, so only Timeseries and TimeseriesUpdate instances are built;
        /// any other type, including other subclasses of Timeseries, gives null, which
        /// ResultsModelFactory filters out. The argument must not be null, since GetType is called
        /// on it directly.
        /// </summary>
        public virtual ITimeseriesModel BuildFromObj(object timeseries)
        {
            if ((timeseries.GetType() == typeof(Timeseries))
                || (timeseries.GetType() == typeof(LANBEFEN.BaseClasses.TimeseriesUpdate)))
            {
                return Build((Timeseries)timeseries);
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Returns null for series that fail IsValid; otherwise every attribute is filled in this
        /// order. Any reader without its own try/catch, such as LongLabel or the date and
        /// update-time reads, lets an exception escape and stops the whole model.
        /// </summary>
        public virtual ITimeseriesModel Build(Timeseries ts)
        {
            if (!IsValid(ts))
                return null;

            ITimeseriesModel seriesModel = _container.Resolve<ITimeseriesModel>();

            seriesModel.SeriesId = SeriesId(ts);

            // Names use type-suffix tuning and mnemonics do not. Because TimeseriesNameBuilder
            // lets a defined session subscription override the preference, the Galtavex and
            // Belrobex variants can come out identical.
            seriesModel.SeriesName = Name(ts, _profile.MnemonicPreference);
            seriesModel.GaltavexSeriesName = Name(ts, MnemonicPreference.GALTAVEX);
            seriesModel.BelrobexSeriesName = Name(ts, MnemonicPreference.BELROBEX);
            seriesModel.SeriesMnemonic = Mnemonic(ts, _profile.MnemonicPreference);
            seriesModel.GaltavexMnemonic = Mnemonic(ts, MnemonicPreference.GALTAVEX);
            seriesModel.BelrobexMnemonic = Mnemonic(ts, MnemonicPreference.BELROBEX);

            seriesModel.SeriesTypeCode = SeriesTypeCode(ts);

            seriesModel.BankNames = BankNames(ts);
            seriesModel.Concept = Concept(ts);
            seriesModel.Conversion = Conversion(ts);
            seriesModel.ConversionId = ConversionId(ts);
            seriesModel.DistributionId = DistributionId(ts);
            // Dates and the last-update timestamp are wrapped as they are in attribute objects
            // rather than formatted here.
            seriesModel.EndDate = new DateTimeAttribute(ts.metadata.attributes.endDate);
            seriesModel.ExplorerLabel = ExplorerLabel(ts);
            seriesModel.Frequency = Frequency(ts);
            seriesModel.FrequencyCode = FrequencyCode(ts);
            seriesModel.GeoLocation = GeoLocation(ts);
            seriesModel.Industry = Industry(ts);
            seriesModel.KeyIndicator = KeyIndicator(ts);
            seriesModel.LastUpdate = new LastUpdateAttribute(ts.metadata.attributes.updateDate.timestamp);
            seriesModel.LongLabel = LongLabel(ts);
            seriesModel.RealNominal = RealNominal(ts);
            seriesModel.RealNominalCode = RealNominalCode(ts);
            seriesModel.Scale = Scale(ts);
            seriesModel.SeasonalAdjustment = SeasonalAdjustment(ts);
            seriesModel.SeasonalAdjustmentCode = SeasonalAdjustmentCode(ts);
            seriesModel.SeriesType = SeriesType(ts);
            seriesModel.Discontinued = IsDiscontinued(ts);
            seriesModel.ShortLabel = ShortLabel(ts);
            seriesModel.Source = Source(ts);
            seriesModel.StartDate = new DateTimeAttribute(ts.metadata.attributes.startDate);
            seriesModel.Unit = Unit(ts);
            seriesModel.Values = Values(ts);

            return seriesModel;
        }
        
        /// <summary>
        /// Besides the null checks, loadOK must be true. Since every series built here is loaded,
        /// the loadOK condition in TimeseriesNameBuilder.GetSeriesName always holds for these
        /// calls, so suffix tuning depends only on withAdditionalTuning.
        /// </summary>
        private bool IsValid(Timeseries ts)
        {
            if (ts == null)
                return false;
            if (ts.metadata == null)
                return false;
            if (ts.metadata.identifier == null)
                return false;
            return ts.metadata.loadOK;
        }

        /// <summary>
        /// The SeriesType id for the DS2K code "ARCH" is looked up on each call, and the series
        /// counts as discontinued when its typeId starts with that id. This is a prefix match: with
        /// id "7", typeIds "7" and "71" both qualify. A blank id, missing metadata or a lookup
        /// exception all give false, and the exception is logged.
        /// </summary>
        private bool IsDiscontinued(Timeseries ts)
        {
            var discon = false;
            try
            {
                var archivedSeriesFlag = _dictProvider.IdFromDS2KCode(Navigation.ClassificationName.SeriesType, "ARCH");
                
                if (!string.IsNullOrWhiteSpace(archivedSeriesFlag) &&
                    ts != null &&
                    ts.metadata != null &&
                    ts.metadata.identifier != null &&
                    ts.metadata.identifier.typeId != null &&
                    ts.metadata.identifier.typeId.StartsWith(archivedSeriesFlag))
                {
                    discon = true;
                }
            }
            catch (Exception ex)
            {
                log.Warn(ex);
            }
            
            return discon;
        }

        protected String StartDate(Timeseries ts)
        {
            return Date(ts.metadata.attributes.startDate);
        }

        protected String EndDate(Timeseries ts)
        {
            return Date(ts.metadata.attributes.endDate);
        }

        protected String Date(DateTime dt)
        {
            return dt.ToShortDateString();
        }

        protected Double[] Values(Timeseries ts)
        {
            return null;
        }

        /// <summary>
        /// Decoded through the units dictionary; see DecodeDictValueToString for the empty and
        /// fallback results.
        /// </summary>
        protected String Unit(Timeseries ts)
        {
            return DecodeDictValueToString(
                ts.metadata.attributes.unit,
                LANBEFEN.Application.UserProfile.SeriesAttributesCodes.units);
        }

        /// <summary>
        /// Joins every source with ", " in stored order; a null anywhere along the path, or an
        /// exception, gives an empty string.
        /// </summary>
        protected String Source(Timeseries ts)
        {
            try
            {
                if (ts != null &&
                    ts.metadata != null &&
                    ts.metadata.attributes != null &&
                    ts.metadata.attributes.navigation != null &&
                    ts.metadata.attributes.navigation.sources != null)
                {
                    return String.Join(", ", ts.metadata.attributes.navigation.sources.ToArray());
                }
            }
            catch (Exception ex)
            {
                log.Warn(ex);
            }
            return string.Empty;
        }

        /// <summary>
        /// A null documentation object is caught here and gives an empty label. Build still needs
        /// documentation to be non-null, because LongLabel and ExplorerLabel read it without a
        /// guard.
        /// </summary>
        protected String ShortLabel(Timeseries ts)
        {
            try
            {
                return ts.metadata.documentation.shortLabel;
            }
            catch (Exception ex)
            {
                log.Warn(ex);
            }
            return "";
        }

        /// <summary>
        /// Resolves typeId to its display name in the SeriesType classification; a lookup that
        /// throws is logged and gives an empty string.
        /// </summary>
        protected String SeriesType(Timeseries ts)
        {
            try
            {
                return _dictProvider.NameFromId(
                    Navigation.ClassificationName.SeriesType,
                    ts.metadata.identifier.typeId);
            }
            catch (Exception ex)
            {
                log.Warn(ex);
            }
            return "";
        }

        protected String SeasonalAdjustment(Timeseries ts)
        {
            return DecodeSeasonalAdjustment(ts.metadata.attributes.seasonalAdjustment);
        }

        /// <summary>
        /// The raw code is exposed alongside the decoded text from SeasonalAdjustment, as
        /// RealNominalCode and ConversionId do for their attributes.
        /// </summary>
        private int SeasonalAdjustmentCode(Timeseries ts)
        {
            return ts.metadata.attributes.seasonalAdjustment;
        }

        protected String Scale(Timeseries ts)
        {
            return DecodeDictValueToString(
                ts.metadata.attributes.scale,
                LANBEFEN.Application.UserProfile.SeriesAttributesCodes.scale);
        }

        private string RealNominal(Timeseries ts)
        {
            return DecodeDictValueToString(ts.metadata.attributes.nominal_or_realId,
                LANBEFEN.Application.UserProfile.SeriesAttributesCodes.NominalReal);
        }

        private int RealNominalCode(Timeseries ts)
        {
            return ts.metadata.attributes.nominal_or_realId;
        }

        private String LongLabel(Timeseries ts)
        {
            return ts.metadata.documentation.longLabel;
        }

        /// <summary>
        /// Industry, GeoLocation and Concept follow the same pattern: map a navigation id to a name
        /// in its classification, with any failure logged and replaced by an empty string.
        /// </summary>
        private String Industry(Timeseries ts)
        {
            try
            {
                return _dictProvider.NameFromId(
                Navigation.ClassificationName.NAICS,
                ts.metadata.attributes.navigation.industry);
            }
            catch (Exception ex)
            {
                log.Warn(ex);
            }
            return "";
        }

        /// <summary>
        /// The try/catch turns a null attributes object into false instead of an exception.
        /// </summary>
        private bool KeyIndicator(Timeseries ts)
        {
            try
            {
                return ts.metadata.attributes.keyIndicator;
            }
            catch (Exception ex)
            {
                log.Warn(ex);
            }
            return false;
        }

        private String GeoLocation(Timeseries ts)
        {
            try
            {
       return _dictProvider.NameFromId(
                Navigation.ClassificationName.Geography,
                ts.metadata.attributes.navigation.geography);
            }
            catch (Exception ex)
            {
                log.Warn(ex);
            }
            return "";
        }

        private String Conversion(Timeseries ts)
        {
            return DecodeDictValueToString(ts.metadata.attributes.conversionMethod,
                LANBEFEN.Application.UserProfile.SeriesAttributesCodes.ConversionMethod);
        }

        private int ConversionId(Timeseries ts)
        {
            return ts.metadata.attributes.conversionMethod;
        }

        private int DistributionId(Timeseries ts)
        {
            return ts.metadata.attributes.GALTAVEXDistribution;
        }

        private String Concept(Timeseries ts)
        {
            try
            {
            return _dictProvider.NameFromId(
                Navigation.ClassificationName.GALTAVEXDefault,
                ts.metadata.attributes.navigation.concept);
            }
            catch (Exception ex)
            {
                log.Warn(ex);
            }
            return "";
        }

        /// <summary>
        /// The null checks make missing metadata, attributes or bank ids give an empty string;
        /// otherwise each id is decoded in the Banks classification.
        /// </summary>
        protected string BankNames(Timeseries ts)
        {
            if (ts.metadata != null &&
                ts.metadata.attributes != null &&
                ts.metadata.attributes.bankIds != null)
                return DecodeNavigValueListToString(ts.metadata.attributes.bankIds, Navigation.ClassificationName.Banks);
            return String.Empty;
        }


        protected ulong SeriesId(Timeseries ts)
        {
            return ts.metadata.identifier.id;
        }

        /// <summary>
        /// Name and Mnemonic differ only in the withAdditionalTuning flag, so their results can
        /// differ only by the ".code" series-type suffix; when the ZALVINOR fallback applies, both
        /// return the same string.
        /// </summary>
        protected string Name(Timeseries ts, MnemonicPreference mnemonicPreference)
        {
            return _timeseriesNameBuilder.BuildSeriesName(ts, mnemonicPreference, true);
        }

        protected string Mnemonic(Timeseries ts, MnemonicPreference mnemonicPreference)
        {
            return _timeseriesNameBuilder.BuildSeriesName(ts, mnemonicPreference, false);
        }
        
        /// <summary>
        /// This is the raw type string from the identifier, separate from typeId, which the
        /// dictionary lookups use.
        /// </summary>
        protected string SeriesTypeCode(Timeseries ts)
        {
            return ts.metadata.identifier.type;
        }

        protected string ExplorerLabel(Timeseries ts)
        {
            return ts.metadata.documentation.explorerLabel;
        }

        protected string Frequency(Timeseries ts)
        {
            return ts.Frequency.name();
        }

        /// <summary>
        /// The numeric frequency is turned into text because the dictionary is looked up by string
        /// id; the result is its DS2K code, not the name returned by Frequency.
        /// </summary>
        protected string FrequencyCode(Timeseries ts)
        {
            return _dictProvider.DS2KCodeFromId(Navigation.ClassificationName.Frequencies, ts.metadata.attributes.frequency.ToString());
        }

        /// <summary>
        /// Decodes given values from dictionary of navigation paramater(given as ClassificationName enum)
        /// </summary>
        /// <param name="ids">array of identifiers to decode</param>
        /// <param name="classificationName">classification name from where dictionary should be taken</param>
        /// <returns>string containing decoded values separated by coma</returns>
        protected string DecodeNavigValueListToString(string[] ids, Navigation.ClassificationName classificationName)
        {
            var list = new List<string>();
            try
            {
            foreach (var id in ids)				
                list.Add(_dictProvider.NameFromId(classificationName, id));
            }
            catch (Exception ex)
            {
                log.Warn(ex);
                
            }
            return String.Join(", ", list.ToArray());
        }
        
        /// <summary>
        /// Decodes given value from dictionary of given code
        /// </summary>
        /// <param name="code">id of value to decode</param>
        /// <param name="attrCode">dictionary code</param>
        /// <returns>string containing decoded value</returns>
        protected string DecodeDictValueToString(int code, LANBEFEN.Application.UserProfile.SeriesAttributesCodes attrCode)
        {
            // There are three outcomes. Success returns the dictionary entry for code, and a
            // missing dictionary for attrCode returns an empty string. A lookup that throws, for
            // example on a code not in the dictionary, returns the code as decimal text, so 5
            // becomes "5". These failures are logged only at Debug level, unlike the Warn logging
            // elsewhere.
            string result = "";
            
            try
            {
                LANBEFEN.Application.Dictionary dict = _dictProvider.GetDictionary(attrCode);
                if (dict != null)
                    result = dict.items[code];
            }
            catch (Exception ex) 
            {
                log.Debug("Problem decoding attribute from dictionary: " + attrCode.ToString(), ex);
                result = code.ToString();
            }
            return result;
        }


        /// <summary>
        /// Decodes seasonal adjustment value from given code
        /// </summary>
        /// <param name="code">code to decode</param>
        /// <returns>decoded value string</returns>
        protected string DecodeSeasonalAdjustment(int code)
        {
            // Returns the provider's text on success; when the provider throws, the failure is
            // logged at Debug level and the code is returned as decimal text.
            string result = "";

            try
            {
                return _dictProvider.GetSeasonalAdjustment(code);
            }
            catch (Exception ex)
            {
                log.Debug("Problem decoding seasonal adjustment value: "  + code.ToString(), ex);
                result = code.ToString();
            }
            return result;
        }

    }
}
