/*
 * Immutable pair of a rank and a message describing one configuration problem; instances are
 * collected in a list during a load or save and passed to the issues reporter.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public class ConfigIssue : IConfigIssue
    {
        private readonly ConfigIssueRank _rank;
        private readonly string _message;

        public ConfigIssue(ConfigIssueRank rank, string message)
        {
            _rank = rank;
            _message = message;
        }
        public ConfigIssueRank Rank { get { return _rank; } }
        public string Message { get { return _message; } }
    }
}
