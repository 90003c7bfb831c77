/*
 * Receives a collected list of configuration issues to report.
 */
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public interface IConfigIssuesReporter
    {
        void Report(IList<IConfigIssue> issues);
    }
}
