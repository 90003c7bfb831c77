/*
 * Creates default common config and converts between it and its section form, collecting issues on
 * the way out.
 */
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public interface ICommonConfigBuilder
    {
        CommonConfig Create();
        CommonConfigSection ToSection(CommonConfig config, IList<IConfigIssue> configIssues);
        CommonConfig FromSection(CommonConfigSection configSection);
    }
}
