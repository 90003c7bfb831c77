Public Class NOAAObjectIdentifier
    Public stationID As String ' identifies the station object
    Public locationID As String
    Public datatypeID As String 'TEMP PRCP etc
    Public datasetID As String ' identifies the noaa database used
    ''' <summary>
    ''' fromTime and toTime are plain strings, so nothing here checks their format or order.
    ''' </summary>
    Public fromTime As String ' beginning dateafter the unix epoch time (1970)
    Public toTime As String ' YYYy-mm-dd of the form sss - ending date, after the unix epoch, yyyy-mm-dd

End Class
