/*
 * Severity levels a configuration issue can carry, from most to least serious.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public enum ConfigIssueRank
    {
        Error,
        Warning,
        Info
    }
}
