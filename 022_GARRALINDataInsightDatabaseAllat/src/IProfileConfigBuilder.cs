/*
 * Creates default profile config and converts between ProfileConfig and ProfileConfigSection,
 * collecting issues when converting.
 */
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public interface IProfileConfigBuilder
    {
        ProfileConfig Create();
        ProfileConfigSection ToSection(ProfileConfig config, IList<IConfigIssue> configIssues);
        ProfileConfig FromSection(ProfileConfigSection configSection);
    }
}
