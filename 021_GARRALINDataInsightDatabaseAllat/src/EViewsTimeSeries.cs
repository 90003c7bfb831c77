/*
 * Plain data holder for one series: identifier, series type, two-dimensional attribute table and
 * values.
 */
namespace GARRALIN.DataInsight.Database.Allatia
{
    public class EViewsTimeSeries
    {
        public string ObjectId { get; set; }
        public string SeriesType { get; set; }
        public object[,] Attributes { get; set; }
        public double[] Values { get; set; }
    }
}
