/*
 * Settings the translators read: revision timestamp format, default bank (writable), default
 * series type, plus Application.
 */
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace GARRALIN.DataInsight.Database.Allatia
{
    public interface ISettings
    {
        string Application { get; }
        string RevisionFormat { get; }
        string DefaultBank { get; set; }
        string DefaultSeriesType { get; }
    }
}
