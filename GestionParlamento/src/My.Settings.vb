' The My.Settings accessor of a VB program for the settings class of MySettings.Designer.vb.
Namespace My
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.GestionParlamento.MySettings
            Get
                Return Global.GestionParlamento.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
