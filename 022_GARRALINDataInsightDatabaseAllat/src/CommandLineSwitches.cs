/*
 * Switch tokens that are matched exactly and case-sensitively; the user and password switches take
 * the token that follows as their value.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public class CommandLineSwitches
    {
        public const string User = "-u";
        public const string Password = "-p";
        public const string Inactive = "/inactive";
        public const string Close = "/close";
    }
}
