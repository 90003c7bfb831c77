/*
 * Result of setting the context, adding nothing to the base's error fields.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Contracts
{
    public class AllatiaSetContextResult : AllatiaContextAccessResult
    {
    }
}
