/*
 * Converts profile settings between two shapes: ProfileConfig, which holds column names as string
 * arrays, and ProfileConfigSection, which holds them as TimeSeriesAttribute lists. ToSection
 * parses names into enum values, skips the ones it can't parse and records a Warning issue for
 * each. FromSection turns enum values back into their names and keeps null lists as null. Create
 * builds its default as a section and passes it through FromSection, so default and stored data
 * share one conversion path.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public class ProfileConfigBuilder : IProfileConfigBuilder
    {
        /// <summary>
        /// Default profile: no column order (null) and seven visible columns, returned as their
        /// enum names, e.g. "ShortLabel".
        /// </summary>
        public ProfileConfig Create()
        {
            var config = new ProfileConfigSection
            {
                ColumnsOrder = null,
                VisibleColumns = this.DefaultVisibleColumns()
            };

            return this.FromSection(config);
        }

        /// <summary>
        /// Null lists in the input become empty lists here, so the returned section never holds
        /// null lists, while FromSection keeps nulls.
        /// </summary>
        public ProfileConfigSection ToSection(ProfileConfig config, IList<IConfigIssue> configIssues)
        {
            var section = new ProfileConfigSection
            {
                ColumnsOrder = new List<TimeSeriesAttribute>(),
                VisibleColumns = new List<TimeSeriesAttribute>()
            };

            if (config.ColumnsOrder != null)
            {
                foreach (string columName in config.ColumnsOrder)
                {
                    TimeSeriesAttribute attributeValue;
                    // Parsing ignores case, so "shortlabel" and "ShortLabel" both give
                    // TimeSeriesAttribute.ShortLabel; any other name is dropped from the list.
                    if (Enum.TryParse(columName, true, out attributeValue))
                    {
                        section.ColumnsOrder.Add(attributeValue);
                    }
                    else
                    {
                        configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, string.Format("Column name in order is invalid: {0}", columName)));
                    }
                }
            }

            if (config.VisibleColumns != null)
            {
                foreach (string columName in config.VisibleColumns)
                {
                    TimeSeriesAttribute attributeValue;
                    // Same case-insensitive parse as above; invalid names are skipped with a
                    // warning, so the output list can be shorter than the input.
                    if (Enum.TryParse(columName, true, out attributeValue))
                    {
                        section.VisibleColumns.Add(attributeValue);
                    }
                    else
                    {
                        configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, string.Format("Visible column name is invalid: {0}", columName)));
                    }
                }
            }
            return section;
        }

        public ProfileConfig FromSection(ProfileConfigSection configSection)
        {
            // A null list stays null rather than becoming an empty array, so "no order set" is
            // kept distinct from "empty order".
            string[] columnsOrder = configSection.ColumnsOrder != null ?  (from i in configSection.ColumnsOrder select i.ToString()).ToArray() : null;
            string[] visibleColumns = configSection.VisibleColumns != null ? (from i in configSection.VisibleColumns select i.ToString()).ToArray() : null;


            return new ProfileConfig
            {
                ColumnsOrder = columnsOrder,
                VisibleColumns = visibleColumns,
            };
        }

        #region create from enums

        /// <summary>
        /// The columns Create shows by default, in this display order.
        /// </summary>
        private IList<TimeSeriesAttribute> DefaultVisibleColumns()
        {
            return new List<TimeSeriesAttribute>
            {
                TimeSeriesAttribute.ShortLabel, 
                TimeSeriesAttribute.SeriesType,
                TimeSeriesAttribute.Frequency,
                TimeSeriesAttribute.Source,
                TimeSeriesAttribute.Unit,
                TimeSeriesAttribute.Conversion, 
                TimeSeriesAttribute.Distribution,
            };
        }

        #endregion
    }
}
