/*
 * A defined session subscription takes precedence over the caller's preference when picking the
 * mnemonic variant. If the picked variant has no mnemonic, the other variant is used instead. The
 * type suffix is looked up in the dictionaries, and a blank outcome is replaced by the ZALVINOR
 * identifier string. Session, settings and dictionaries are resolved from the container once and
 * shared by every call.
 */
using System;
using Microsoft.Practices.Unity;

using LANBEFEN.Timeseries;
using LANBEFEN.Persistence;
using LANBEFEN.Persistence.Navigation;
using LANBEFEN.Application;

using Models;

using Magellan.Dictionaries;
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using Models.Profile;
using log4net;
using Magellan.MagellanSession;

namespace Magellan.Timeseries.AttributesDecode
{
    using Timeseries = LANBEFEN.Timeseries.Timeseries;

    /// <summary>
    /// Chooses between the GALTAVEX and BELROBEX mnemonic for a series and optionally appends the
    /// series type suffix.
    /// </summary>
    public class TimeseriesNameBuilder : ITimeseriesNameBuilder
    {
        protected IUnityContainer _container;
        protected ISession _session;
        protected IGlobalSettings _settings;
        protected IDictionariesProvider _dicts;

        /// <summary>
        /// Dependencies are resolved eagerly, so the session and settings objects captured here are
        /// the ones consulted for every later name.
        /// </summary>
        public TimeseriesNameBuilder(IUnityContainer container)
        {
            _container = container;
            _session = container.Resolve<ISession>();
            _settings = container.Resolve<IGlobalSettings>();
            _dicts = container.Resolve<IDictionariesProvider>();
        }

        /// <summary>
        /// A missing GALTAVEX or BELROBEX identifier object is passed on as a null mnemonic instead
        /// of being dereferenced.
        /// </summary>
        public string BuildSeriesName(Timeseries timeseries, MnemonicPreference mnemonicPreference, bool withAdditionalTuning)
        {
            // The chosen variant may still be blank when neither mnemonic exists; the ZALVINOR
            // identifier string is then used so a name is never blank.
            string result = WhichMnemonicShouldBeUsed(timeseries, mnemonicPreference) == MnemonicPreference.GALTAVEX ?
                GetSeriesName(timeseries, timeseries.metadata.identifier.galtavex != null ? timeseries.metadata.identifier.galtavex.mnemonic : null, withAdditionalTuning) :
                GetSeriesName(timeseries, timeseries.metadata.identifier.belrobex != null ? timeseries.metadata.identifier.belrobex.mnemonic : null, withAdditionalTuning);
 
            if (result.IsBlank())
            {
                result = timeseries.metadata.identifier.ToStringZALVINOR();
            }

            return result;
        }

        protected string GetSeriesName(Timeseries timeseries, string mnemonic, bool withAdditionalTuning)
        {
            // Null signals a missing mnemonic so the caller falls back to the ZALVINOR identifier.
            if (mnemonic.IsBlank())
                return null;
                
            string name = mnemonic;

            // Tuning applies to loaded series, or to unloaded ones lacking a ZALVINOR mnemonic.
            if (timeseries.metadata.loadOK || timeseries.metadata.identifier.zalvinor == null || timeseries.metadata.identifier.zalvinor.Mnemonic == null)
            {
                // withAdditionalTuning is true for display names and false for plain mnemonics.
                // Series whose typeId equals the configured hist type never get a suffix. Example:
                // mnemonic "ABC" whose type maps to code "X" becomes "ABC.X".
                if (withAdditionalTuning)
                {
                    if (!IsHistSeriesType(timeseries))
                        name += GetSeriesTypeSuffix(timeseries);
                }
            }
            return name;
        }

        /// <summary>
        /// Looks up the DS2K code of the series type by typeId; a blank code adds nothing, so the
        /// name stays the bare mnemonic.
        /// </summary>
        protected string GetSeriesTypeSuffix(Timeseries timeseries)
        {
            string text = _dicts.DS2KCodeFromId(Navigation.ClassificationName.SeriesType, timeseries.metadata.identifier.typeId);
            if (text.IsNotBlank())
            {
                return String.Format(".{0}", text);
            }
            return String.Empty;
        }

        protected string CutOutFrequency(string name)
        {
            int indexOfDot = name.IndexOf('.');
            if (indexOfDot > 0)
                name = name.Substring(0, indexOfDot);
            return name;
        }

        protected bool IsHistSeriesType(Timeseries timeseries)
        {
            return timeseries.metadata.identifier.typeId.Equals(_settings.HistType);
        }

        /// <summary>
        /// True only when the variant object exists and its mnemonic is non-null and non-empty; a
        /// mnemonic made only of whitespace still counts as present here.
        /// </summary>
        protected bool HasBELROBEXMnemonic(Timeseries timeseries)
        {
            bool res = false;
            if (timeseries.metadata.identifier.belrobex != null && timeseries.metadata.identifier.belrobex.mnemonic != null && !timeseries.metadata.identifier.belrobex.mnemonic.Equals(String.Empty))
            {
                res = true;
            }
            return res;
        }

        /// <summary>
        /// Same test as HasBELROBEXMnemonic, applied to the GALTAVEX identifier.
        /// </summary>
        protected bool HasGALTAVEXMnemonic(Timeseries timeseries)
        {
            bool res = false;
            if (timeseries.metadata.identifier.galtavex != null && timeseries.metadata.identifier.galtavex.mnemonic != null && !timeseries.metadata.identifier.galtavex.mnemonic.Equals(String.Empty))
            {
                res = true;
            }
            return res;
        }

        /// <summary>
        /// A defined subscription overrides the argument: a Galtavex subscription picks GALTAVEX,
        /// and any other defined subscription picks BELROBEX. Without a subscription, a BELROBEX
        /// preference picks BELROBEX and any other preference picks GALTAVEX. In each case the
        /// other variant is returned if the picked one lacks a mnemonic, without checking whether
        /// the other has one. When both are missing, the result has no mnemonic either, and
        /// BuildSeriesName uses the ZALVINOR string.
        /// </summary>
        protected MnemonicPreference WhichMnemonicShouldBeUsed(Timeseries timeseries, MnemonicPreference mnemonicPreference)
        {
            if (_session.SubscriptionType != SubscriptionType.NotDefined)
            {
                if (_session.SubscriptionType.Equals(SubscriptionType.Galtavex))
                {
                    if (!HasGALTAVEXMnemonic(timeseries))
                    {
                        return MnemonicPreference.BELROBEX;
                    }
                    return MnemonicPreference.GALTAVEX;
                }
                else
                {
                    if (!HasBELROBEXMnemonic(timeseries))
                    {
                        return MnemonicPreference.GALTAVEX;
                    }
                    return MnemonicPreference.BELROBEX;
                }
            }
            else
            {
                // Example: no subscription, preference BELROBEX and an empty BELROBEX mnemonic, so
                // GALTAVEX is returned.
                if (mnemonicPreference.Equals(MnemonicPreference.BELROBEX))
                {
                    if (!HasBELROBEXMnemonic(timeseries))
                    {
                        return MnemonicPreference.GALTAVEX;
                    }
                    else
                    {
                        return MnemonicPreference.BELROBEX;
                    }
                }
                else
                {
                    if (!HasGALTAVEXMnemonic(timeseries))
                    {
                        return MnemonicPreference.BELROBEX;
                    }
                    else
                    {
                        return MnemonicPreference.GALTAVEX;
                    }
                }
            }
        }


    }
}
