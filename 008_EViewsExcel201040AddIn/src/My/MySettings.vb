Namespace My

    ''' <summary>
    ''' Exposes the add-in's settings (MySettings) as My.Settings.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.EViews_Excel2010_40_AddIn.MySettings
            Get
                Return Global.EViews_Excel2010_40_AddIn.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
