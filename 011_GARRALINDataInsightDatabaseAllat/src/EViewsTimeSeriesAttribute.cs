/*
 * Lists the attribute names of a series on the EViews side. Members are numbered from zero in
 * declaration order, so inserting one shifts every later value.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Contracts
{
    public enum EViewsTimeSeriesAttribute
    {
        Display_Name,
        Type,
        Freq,
        Start,
        End,
        Last_Update,
        Obs,
        Convert_HiLo,
        Convert_LoHi,
        Description,
        Source,
        Units,
        Remarks,
        History,
        LinkId,
        ShortLabel,
        LongLabel,
        GARRALIN_SPECIFIC,
        PkType,
        Name,
        DescriptionLine2,
        DescriptionLine3
    }
}
