/*
 * Wraps a time series as metadata plus data and forwards most operations to the data object,
 * usually skipping them when data is null. Outcomes are written back into the metadata:
 * applyFunction stores failures there, truncate sets the truncated flag, and
 * CalculateIsBillableAttribute sets IsBillable. transform applies a function to a clone, so the
 * original series is left unchanged. The frequency, formula and identifier helpers read the
 * metadata and fall back to defaults when parts are missing.
 */
using System;
using LANBEFEN.Timeseries.Utility;

namespace LANBEFEN.Timeseries
{

	[Serializable]
	public class Timeseries : ICloneable
	{
	    public Timeseries()
        {
		    m_metadata = new TimeseriesMetadata();
		    m_data = new TimeseriesData();
	    }

        /// <summary>
        /// Takes the data and metadata of other's clone rather than sharing other's objects. other
        /// must be non-null, and its data and metadata must be set, because Clone reads both.
        /// </summary>
        public Timeseries(Timeseries other)
        {
            Timeseries newTimeseries = other.Clone() as Timeseries;
            this.data = newTimeseries.data;
            this.metadata = newTimeseries.metadata;
        }

	    #region Members (mandatory)

	    private TimeseriesMetadata m_metadata;
        public TimeseriesMetadata metadata
	    {
		    get { return(m_metadata); }
		    set { m_metadata = value; }
	    }

	    private TimeseriesData m_data;
        public TimeseriesData data
	    {
		    get { return(m_data); }
		    set { m_data = value; }
	    }
	    #endregion

        /// <summary>
        /// Hashes only the metadata identifier, so two series with the same identifier hash alike
        /// whatever their data.
        /// </summary>
        public override int GetHashCode()
        {
            return metadata.identifier.GetHashCode();
        }

	    /// <summary>
	    /// Unlike the other forwarding methods, a null data object here raises TimeseriesException
	    /// instead of being skipped.
	    /// </summary>
	    public void setDateRange(TimeseriesDate startDate,TimeseriesDate endDate)
        {
            if (data != null)
            {
                data.setDateRange(startDate, endDate);
            }
            else
            {
                throw new TimeseriesException("Timeseries setDateRange: null data");
            }
        }

        public void applyFunction(string fnName, TimeseriesOptions tso)
	    {
            if (data != null)
            {
                // A TimeseriesException does not propagate. It sets fnOK to false and keeps the
                // message in fnFailure, so callers must check the metadata to learn of a failure.
                try
                {
                    data.applyFunction(fnName, tso);
                }
                catch (TimeseriesException e)
                {
                    metadata.fnOK = false;
                    metadata.fnFailure = e.Message;
                }
            }
	    }

        /// <summary>
        /// Failures from the function end up in the clone's metadata, not in an exception.
        /// </summary>
        public Timeseries transform(string fnName, TimeseriesOptions tso)
        {
            Timeseries newTimeseries = (Timeseries)this.Clone();
            newTimeseries.applyFunction(fnName, tso);
            return newTimeseries;
        }

        /// <summary>
        /// truncated is set only when data.truncate returns true; a false result never clears the
        /// flag.
        /// </summary>
        public void truncate(ulong maxObservations)
        {
            if ((data != null)&&
                data.truncate(maxObservations))
            {
                if (metadata != null)
                {
                    metadata.truncated = true;
                }
            }
        }
        public void reverse()
        {
            if (data != null)
                data.reverse();
        }
        public void replaceNAs()
        {
            if (data != null)
            {
                // Without attributes, endDate stays null and that null is passed to replaceNAs.
                // Otherwise the end date from the attributes is converted to a CalendarDate.
                CalendarDate endDate = null;
                if ((metadata != null)&&
                    (metadata.attributes != null))
                {
                    endDate = new CalendarDate();
                    endDate.fromDateTime(metadata.attributes.endDate);
                }
                data.replaceNAs(endDate);
            }
        }
        public void distributeTo(Frequency freq)
	    {
            if (data != null)
                data.distributeTo(freq);
        }

        // Needed for rebases.
        private string date2str(TimeseriesDate date)
        {
            // Only CalendarDate values are formatted, as MMDDYYYY text. A null date or any other
            // subtype gives an empty rebase argument in formula.
            string dateStr = "";
            if ((date != null) &&
                (date is CalendarDate))
            {
                CalendarDate cd = (CalendarDate)date;
                dateStr = cd.ToStringMMDDYYYY();
            }
            return(dateStr);
        }

        /// <summary>
        /// Option 0 uses the short label, 1 the GALTAVEX form and 2 the BELROBEX form; any other option
        /// leaves the label empty and returns "". Any exception also yields "".
        /// </summary>
        public string formula(int option)
        {
            string formula = "";
            if (metadata != null)
            {
                try {
                  string label = "";
                  switch (option) {
                    case 0: label = metadata.documentation.shortLabel; break;
                    case 1: label = metadata.identifier.ToStringGALTAVEX(); break;
                    case 2: label = metadata.identifier.ToStringBELROBEX(); break;
                  };
                  if (label.Length > 0) {
                    if (metadata.fnToApply != null) {
                      int count = metadata.fnToApply.Count;
                      if (count > 0) {
                        int argCount = 0;
                        string str = "";
                        // Each function wraps everything built so far, so later entries end up
                        // outermost, and functions starting with convert are left out. The label
                        // is inserted innermost after the loop.
                        foreach (string fn in metadata.fnToApply) {
                          if (!fn.ToLower().StartsWith("convert")) {
                            if (fn.ToLower().Equals("movingaverage")) {
                              // Names are compared case-insensitively but written as stored.
                              // Moving average adds its period count as a leading argument, and
                              // rebase adds its two dates.
                              str = fn + "(" + metadata.nperMA + "," + str;
                            } else
                            if (fn.ToLower().Equals("rebase")) {
                              str = fn + "(" + date2str(metadata.RebaseDate1) + "," + date2str(metadata.RebaseDate2) + "," + str;
                            } else
                            str = fn + "(" + str;
                            argCount++;
                          }
                        }
                        // Example: fnToApply ["log", "convertQ", "movingaverage"], nperMA 4 and
                        // label X. The loop builds "log(", skips the convert entry, then builds
                        // "movingaverage(4,log(". Two calls were counted, so the result is
                        // movingaverage(4,log(X)).
                        str = str + label;
                        if (argCount > 0) {
                          for (int i = 0; i < argCount; i++)
                            str = str + ")";
                        }
                        label = str;
                      }
                    }
                    formula = label;
                  }
                } catch { }
            }
            return(formula);
        }

	    // SPECIAL: Full series identification string.
        public string FullIdentifier()
	    {
		    // Both overloads return an empty string, not null, when the metadata or its identifier
		    // is missing.
		    string identifier = "";
            
            if ( (metadata != null)&&
                 (metadata.identifier != null) )
                identifier = metadata.identifier.FullIdentifier();
		    
            return (identifier);
	    }

	    public string FullIdentifier(LANBEFEN.Application.UserProfile.MnemonicPreference preference)
	    {
		    string identifier = "";

            if ((metadata != null) &&
                (metadata.identifier != null))
                identifier = metadata.identifier.FullIdentifier(preference);

            return (identifier);
	    }

        public void setGALTAVEXBankName(LANBEFEN.Application.BankList blist)
        {
            // Any exception is swallowed and the bank name keeps its old value; this includes one
            // from a null metadata or bank list. A null or empty name from getName also leaves it
            // unchanged.
            try
            {
                if ((metadata.identifier != null) &&
                    (metadata.identifier.galtavex != null) &&
                    (metadata.identifier.galtavex.bankId != null)
                    )
                {
                    string bankname = blist.getName(metadata.identifier.galtavex.bankId);
                    if (bankname != null && bankname.Length > 0)
                        metadata.identifier.galtavex.bankName = bankname;
                }
            }
            catch
            {
            }
        }

        public void adjustDates()
        {
            // Only a valid interval is adjusted, and weekly frequencies use a separate weekly
            // adjustment. Exceptions are swallowed.
            try
            {
                if (data != null &&
                    data.vector != null &&
                    data.vector.interval != null &&
                    data.vector.interval.isValid())
                {
                    if (data.vector.interval.frequency.isWeekly())
                        data.vector.interval.adjustWeeklyDates();
                    else
                        data.vector.interval.adjustDates();
                }
            }
            catch { }
        }

        public Interval intervalAvailable()
        {
            // Gives the range the attributes declare, not what is loaded. Without attributes it
            // returns a default Interval, never null.
            Interval availInterval = new Interval();
            if (metadata != null &&
                metadata.attributes != null)
            {
                availInterval.frequency = new Frequency(metadata.attributes.frequencyCode);
                availInterval.start = new CalendarDate(metadata.attributes.startDate);
                availInterval.end = new CalendarDate(metadata.attributes.endDate);
            }
            return (availInterval);
        }

        public Frequency loadedFrequency()
        {
            // Reads the frequency of the loaded vector, unlike availableFrequency, which reads the
            // attributes. Gives null when the data, vector or interval is missing.
            Frequency loadedfreq = null;
            if (data != null &&
                data.vector != null &&
                data.vector.interval != null)
                loadedfreq = data.vector.interval.frequency;
            return (loadedfreq);
        }

        /// <summary>
        /// Return the frequency that series is available in, as declared by the series attributes.
        /// </summary>
        /// <returns>The frequency the series is available in, or null if it is unspecified</returns>
        public Frequency availableFrequency()
        {
            Frequency availFreq = null;
            if (metadata != null &&
                metadata.attributes != null &&
                metadata.attributes.frequencyCode != Frequency.FrequencyCode.UNSPECIFIED)
                availFreq = (new Frequency(metadata.attributes.frequencyCode));
            return (availFreq);
        }

        // Rebase data
        public void RebaseAt(TimeseriesDate date, TimeseriesDate endDate)
        {
            if (data != null)
                data.RebaseAt(date, endDate);
        }

        // Get value of Timeseries at given date.
        public double ValueAt(TimeseriesDate date)
        {
            // Returns NaN when there is no data, so callers must test with double.IsNaN, since NaN
            // never equals itself.
            double val = double.NaN;
            if (data != null)
                val = data.ValueAt(date);
            return (val);
        }

        /*
    * Clone
    */
	public Object Clone()
	{
       
        // Calls Clone on data and metadata, which must both be non-null. The defaults created by
        // the constructor are replaced.
        Timeseries newTimeseries = new Timeseries();
        newTimeseries.data = (TimeseriesData)(this.data.Clone());
        newTimeseries.metadata = (TimeseriesMetadata)(this.metadata.Clone());
        return newTimeseries;
	}

    // Frequency of the timeseries.
    public virtual Frequency.FrequencyCode FrequencyCode
    {
        // Order of precedence: the loaded vector's frequency, then the GALTAVEX frequency, then a
        // nonzero ZALVINOR frequency, then the attributes code. Any exception along the way gives
        // UNSPECIFIED.
        get
        {
            // If loaded, use loaded frequency.
            if (metadata.loadOK &&
                data.vector != null &&
                data.vector.interval != null &&
                data.vector.interval.frequency != null)
                return (data.vector.interval.frequency.frequencyCode);
            // Reached only when no loaded frequency applies. A null galtavex or zalvinor part
            // throws into the catch, so a series without galtavex gives UNSPECIFIED even if its
            // attributes carry a code.
            try
            {
                if (metadata.identifier.galtavex.frequency != null)
                    return ((Frequency.FrequencyCode)metadata.identifier.galtavex.frequency.code);
                if (metadata.identifier.zalvinor.Frequency != null && metadata.identifier.zalvinor.Frequency.code != 0)
                    return ((Frequency.FrequencyCode)metadata.identifier.zalvinor.Frequency.code);
                return (metadata.attributes.frequencyCode);
            }
            catch
            {
                return (Frequency.FrequencyCode.UNSPECIFIED);
            }
        }
    }

        public Frequency Frequency
        {
            get
            {
                return (new Frequency(FrequencyCode));
            }
        }

        public int VectorLength
        {
            get
            {
                // Reports zero unless loadOK is set and a vector exists. metadata must be
                // non-null, and data must be too when loadOK is set.
                if (metadata.loadOK)
                    if (data.vector != null)
                        return(data.vector.size());
                    else
                        return(0);
                else
                    return (0);
            }
        }

        public void Trim()
        {
            if (this.data != null)
                data.Trim();
        }

        public void LTrim()
        {
            if (this.data != null)
                data.LTrim();
        }

        public void RTrim()
        {
            if (this.data != null)
                data.RTrim();
        }
        /// <summary>
        /// Compares tableset_name case-insensitively with the first item of each entry. Each entry
        /// must be an ArrayList whose first item is a string. Null or empty input gives false.
        /// </summary>
        private bool __ArrayContainsTablesetName(System.Collections.ArrayList al, string tableset_name)
        {
            if (al != null && al.Count > 0 && tableset_name != null)
            {
                tableset_name = tableset_name.ToLower();
                foreach (System.Collections.ArrayList item in al)
                {
                    string objStr = (string)item[0];
                    if (objStr.ToLower().Equals(tableset_name))
                        return true;
                }
            }
            return false;
        }
        public void CalculateIsBillableAttribute(LANBEFEN.Application.User user)
        {
            if (user != null && m_metadata != null && m_metadata.attributes != null)
            {
                // The flag is reset first and set to true only at the end, so every early return
                // leaves it false.
                m_metadata.IsBillable = false;
                bool isBillable = false;
                if (m_metadata.attributes.tablesets != null && m_metadata.attributes.tablesets.Length > 0 &&
                    user.tablesets != null && user.tablesets.Count > 0 &&
                    user.ppv_tablesets != null && user.ppv_tablesets.Count > 0)
                {
                    // Example: with tablesets "A, B", user tablesets A and B, and ppv_tablesets
                    // holding only A, A sets isBillable. B is held but is not ppv, so the method
                    // returns and the series is not billable. Tablesets the user lacks are
                    // ignored.
                    string[] tablesets = m_metadata.attributes.tablesets.Split(new char[] { ',' });
                    foreach (string tabset in tablesets)
                    {
                        string tabsetName = tabset.Trim();

                        if (__ArrayContainsTablesetName(user.tablesets,tabsetName))
                        {
                            if (__ArrayContainsTablesetName(user.ppv_tablesets, tabsetName))
                                isBillable = true;
                            else
                                return;
                        }
                    }
                }

                // Runs even when no tableset matched, so a ppv bank alone can make the series
                // billable. A found bank without ppv returns at once, and banks not in the user's
                // list are skipped.
                if (user.bankList != null && user.bankList.count() > 0)
                {
                    // The belrobexBanks name list takes priority; bankIds is consulted only when that
                    // list is empty or absent.
                    if (metadata.attributes.belrobexBanks != null && m_metadata.attributes.belrobexBanks.Length > 0)
                    {
                        string[] belrobexBanks = m_metadata.attributes.belrobexBanks.Split(new char[] { ',' });
                        foreach (string belrobexBank in belrobexBanks)
                        {
                            LANBEFEN.Application.Bank bank = user.bankList.getBankByName(belrobexBank);
                            if (bank != null)
                            {
                                if (bank.ppv)
                                    isBillable = true;
                                else
                                    return;
                            }
                        }
                    }
                    else if (metadata.attributes.bankIds != null)
                    {
                        foreach (string bankId in metadata.attributes.bankIds)
                        {
                            LANBEFEN.Application.Bank bank = user.bankList.getBank(bankId);
                            if (bank != null)
                            {
                                if (bank.ppv)
                                    isBillable = true;
                                else
                                    return;
                            }
                        }
                    }
                }

                // Reached only if no early return fired.
                if (isBillable)
                    m_metadata.IsBillable = true;
            }
        }
    }
}
