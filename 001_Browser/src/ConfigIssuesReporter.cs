/*
 * Reports configuration issues. With no issues it does nothing, with only non-Error issues it logs
 * a warning, and with at least one Error-ranked issue it logs an error and throws.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text;
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using log4net;

namespace Browser
{
	public class ConfigIssuesReporter : IConfigIssuesReporter
	{
		private static readonly log4net.ILog Log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		public void Report(IList<IConfigIssue> issues)
		{
			if (issues == null || issues.Count == 0)
				return;

			var isNotFatal = issues.Any(i => i.Rank == ConfigIssueRank.Error);

			// contentLine collects the header plus every issue for the log. contentBody gets the
			// header plus only the Error-ranked issues, for the exception message.
			var contentLine = new StringBuilder();

			contentLine.Append(isNotFatal ? "Errors" : "Issues");
			contentLine.AppendLine(" occurred while reading configuration:");

			var contentBody = new StringBuilder(contentLine.ToString());

			foreach (var issue in issues)
			{
				var tmp = string.Format("  {0}: {1}", issue.Rank, issue.Message);

				contentLine.AppendLine(tmp);

				if (issue.Rank == ConfigIssueRank.Error)
					contentBody.AppendLine(tmp);
			}

			if (isNotFatal)
			{
				Log.Error(contentLine);
				throw new Exception(contentBody.ToString());
			}

			Log.Warn(contentLine);
		}
	}
}
