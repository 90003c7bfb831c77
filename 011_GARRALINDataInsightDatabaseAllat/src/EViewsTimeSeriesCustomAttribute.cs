/*
 * Extra EViews series attribute names, numbered from zero by declaration order.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Contracts
{
    public enum EViewsTimeSeriesCustomAttribute
    {
        Banks,
        Scale,
        ExplorerLabel,
        ExplorerScale,
        Label
    }
}
