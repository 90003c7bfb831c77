/*
 * Turns a list of configuration issues into one report whose heading depends on the ranks present.
 * If any issue is an error, the report is thrown as a COMException; otherwise it is shown in a
 * warning message box.
 */
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using GARRALIN.DataInsight.Database.Allatia.Configuration;

namespace GARRALIN.DataInsight.Database.Allatia
{
    public class AllatiaConfigIssuesReporter : IConfigIssuesReporter
    {
        public void Report(IList<IConfigIssue> issues)
        {
            // Null or empty input reports nothing, so a heading is only built when there is at
            // least one issue.
            if (issues == null || issues.Count == 0) return;

            // For example, one Error-ranked issue and one other issue give the heading "Errors and
            // some other issues occurred while reading configuration:". It is followed by one
            // indented "Rank: Message" line per issue, in list order.
            var hasErrors = issues.Any(i => i.Rank == ConfigIssueRank.Error);
            var hasOtherIssues = issues.Any(i => i.Rank != ConfigIssueRank.Error);

            var issuesDescription = new System.Text.StringBuilder();
            if (hasErrors)
            {
                issuesDescription.Append("Errors");
                if (hasOtherIssues)
                    issuesDescription.Append(" and some other issues");
            }
            else if(hasOtherIssues)
            {
                issuesDescription.Append("Some issues");
            }
            issuesDescription.Append(" occurred while reading configuration:");

            foreach (var issue in issues)
            {
                issuesDescription.AppendLine();
                issuesDescription.AppendFormat("  {0}: {1}", issue.Rank, issue.Message);
            }

            if (hasErrors)
                throw new COMException(issuesDescription.ToString(), -2147219389);
            else
                MessageBox.Show(issuesDescription.ToString(), "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }
    }
}
