/*
 * Converts between refresh ids and EViews object-id strings shaped like
 * bank\mnemonic.version.type#revision. ToEViews builds the string, omitting blank parts and the
 * default series type. ToSytanix works in reverse: it strips the revision after '#', then the bank
 * before '\', then splits the rest on '.', filling defaults from ISettings. When no version is
 * present, it can be derived from destination frequency info. Revisions round-trip only while both
 * directions use the same RevisionFormat.
 */
using GARRALIN.DataInsight.Database.Allatia.Contracts;
using GARRALIN.DataInsight.Database.Allatia.Magellan;
using System;
namespace GARRALIN.DataInsight.Database.Allatia.Translators
{
    public class IdentityTranslator : IIdentityTranslator
    {
        private readonly ISettings _settings;

        public IdentityTranslator(ISettings settings)
        {
            _settings = settings;
        }

        /// <summary>
        /// Example: bank "B", mnemonic "GDP", version "Q", the default series type and a SyncTime
        /// give "B\GDP.Q#" followed by the formatted time. With includeRevision false, the '#' part
        /// is dropped.
        /// </summary>
        public string ToEViews(SytanixSeriesIdForRefresh sytanixId, bool includeRevision)
        {
            string result = "";

            if (sytanixId.Bank.IsNotBlank())
            {
                result = sytanixId.Bank + "\\";
            }

            result += sytanixId.Mnemonic;

            if (sytanixId.Version.IsNotBlank())
            {
                result = result + "." + sytanixId.Version;
            }

            // The default type is omitted. ToSytanix restores it only when the id has no bank and
            // DefaultBank is blank.
            if (sytanixId.SeriesType.IsNotBlank() && sytanixId.SeriesType != _settings.DefaultSeriesType)
            {
                result = result + "." + sytanixId.SeriesType;
            }

            if (includeRevision)
            {
                if (sytanixId.SyncTime.HasValue)
                {
                    result = result + "#" + sytanixId.SyncTime.Value.ToString(_settings.RevisionFormat);
                }
            }

            return result;
        }

        public SytanixSeriesIdForRefresh ToSytanix(string objectId, string destFreqInfo)
        {
            string revStr = null;
            // The revision is cut off first, so a '#' suffix never takes part in the bank or '.'
            // splitting. Everything after the first '#' counts as the revision.
            int revPos = objectId.IndexOf('#');
            if (revPos >= 0)
            {
                revStr = objectId.Substring(revPos + 1, objectId.Length - (revPos + 1));
                objectId = objectId.Substring(0, revPos);
            }

            string bank = null;
            // Only the first backslash separates the bank. An id without one falls back to
            // DefaultBank when that is set.
            int bankPos = objectId.IndexOf('\\');
            if (bankPos >= 0)
            {
                bank = objectId.Substring(0, bankPos);
                objectId = objectId.Substring(bankPos + 1, objectId.Length - (bankPos + 1));
            }
            else
            {
                if (_settings.DefaultBank.IsNotBlank())
                {
                    bank = _settings.DefaultBank;
                }
            }

            SytanixSeriesIdForRefresh sytanixId = ConvertObjectIdIntoSeriesId(objectId, destFreqInfo);
            // SeriesType is null only when the id had fewer than three dot-separated parts.
            if (sytanixId.SeriesType == null && bank == null)
            {
                sytanixId.SeriesType = _settings.DefaultSeriesType;
            }

            if (revStr != null)
            {
                // Throws FormatException when the revision text does not match RevisionFormat
                // exactly.
                sytanixId.SyncTime = DateTime.ParseExact(revStr, _settings.RevisionFormat, null);
            }
            // The bank is assigned only when no series type ended up set. So "B\GDP.Q" keeps bank
            // "B", while "B\GDP.Q.S" gets type "S" and no bank.
            if (sytanixId.SeriesType.IsBlank())
            {
                sytanixId.Bank = bank;
            }

            return sytanixId;
        }

        /// <summary>
        /// Parts beyond the third are ignored. destFreqInfo is used only when the id has no '.';
        /// for example, "GDP" with "D5" gets version "D".
        /// </summary>
        private SytanixSeriesIdForRefresh ConvertObjectIdIntoSeriesId(string objectId, string destFreqInfo)
        {
            // Split always returns at least one element, so parts[0] exists even for an empty id.
            string[] parts = objectId.Split('.');

            SytanixSeriesIdForRefresh result = new SytanixSeriesIdForRefresh();

            result.Mnemonic = parts[0];
          
            if (parts.Length > 1)
            {
                result.Version = parts[1];
                if (parts.Length > 2)
                {
                    result.SeriesType = parts[2];
                }
            }
            else if (destFreqInfo.IsNotBlank())
            {
                result.Version = EViewsFreqInfoToSytanixVersion(destFreqInfo);
            }

            return result;
        }

        /// <summary>
        /// Keeps the text before the first space, then before the first '('. For example, "Q(JAN)
        /// 2000" becomes "Q", "w(tue)" becomes "W", and blank input returns the empty string.
        /// </summary>
        public string EViewsFreqInfoToSytanixVersion(string destFreqInfo)
        {
            if (destFreqInfo.IsBlank())
            {
                return string.Empty;
            }

            string frq = destFreqInfo;

            int posSp = frq.IndexOf(' ');
            if (posSp >= 0)
            {
                frq = frq.Substring(0, posSp);
            }

            int posPar = frq.IndexOf('(');
            if (posPar >= 0)
            {
                frq = frq.Substring(0, posPar);
            }

            // Only D5 collapses to "D". "D7" and other codes pass through upper-cased.
            if (frq.Equals("D5", StringComparison.InvariantCultureIgnoreCase))
            {
                frq = "D";
            }

            return frq.ToUpper();
        }
    }
}
