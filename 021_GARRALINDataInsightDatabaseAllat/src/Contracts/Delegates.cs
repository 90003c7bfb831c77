/*
 * Delegate signatures for database calls made through a dispatcher; each reports failure by
 * returning an Exception.
 */
using System;

namespace GARRALIN.DataInsight.Database.Allatia.Contracts
{
    public delegate Exception SeriesLoadedDelegate(ITimeSeriesCollection series);
    public delegate Exception ShowDatabaseDelegate();
}
