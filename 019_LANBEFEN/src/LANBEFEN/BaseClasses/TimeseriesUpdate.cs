/*
 * Serializable message types for timeseries synchronisation. A request lists each series by
 * mnemonic, type id and sync timestamp. A response lists timeseries objects, each stamped with a
 * sync timestamp and a flag for updated attributes.
 */
using System;
using System.Collections.Generic;
using LANBEFEN.Timeseries;

namespace LANBEFEN.BaseClasses
{
    [Serializable()]
    public class TimeseriesUpdateRequest
    {
        public string zalvinorMnemonic;
        public string typeId;
        public DateTime synchTimestamp;

        public TimeseriesUpdateRequest(string zalvinorMnemonic, string typeId, DateTime synchTimestamp)
        {
            this.zalvinorMnemonic = zalvinorMnemonic;
            this.typeId = typeId;
            this.synchTimestamp = synchTimestamp;
        }
    }

    [Serializable()]
    public class UpdateRequest
    {
        public List<TimeseriesUpdateRequest> timeseriesUpdateRequests = new List<TimeseriesUpdateRequest>();
    }

    [Serializable()]
    public class TimeseriesUpdate : LANBEFEN.Timeseries.Timeseries
    {
        public bool updatedAttributes;

        /// <summary>
        /// The base constructor is given the source series; the passed timestamp then overwrites
        /// metadata.synchTimestamp, so metadata must be non-null after base construction.
        /// </summary>
        public TimeseriesUpdate(LANBEFEN.Timeseries.Timeseries timeseriesUpdate, bool updatedAttributes, DateTime synchTimestamp) : base(timeseriesUpdate)
        {
            metadata.synchTimestamp = synchTimestamp;
            this.updatedAttributes = updatedAttributes;
        }

        /// <summary>
        /// Leaves updatedAttributes false and metadata as the base default constructor sets it.
        /// </summary>
        public TimeseriesUpdate()
        {
        }
    }

    [Serializable()]
    public class UpdateResponse
    {
        public List<TimeseriesUpdate> timeseriesUpdates = new List<TimeseriesUpdate>();
    }
}
