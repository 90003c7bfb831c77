/*
 * A configuration problem: its severity rank and a readable message.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public interface IConfigIssue
    {
        ConfigIssueRank Rank { get; }
        string Message { get; }
    }
}
