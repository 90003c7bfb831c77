/*
 * Server environments whose configuration can be selected.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public enum ServerEnvironment
    {
        DEV,
        QA,
        PROD,
    }
}
