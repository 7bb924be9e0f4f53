Namespace My

    ''' <summary>
    ''' The application's settings, read from App.config (TransferTool.exe.config beside the exe).
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>Base address of the transfer API that RASAPIInteract calls.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:5080/")>
        Public ReadOnly Property APIBaseAddress() As String
            Get
                Return CType(Me("APIBaseAddress"), String)
            End Get
        End Property
    End Class
End Namespace

Namespace My
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.TransferTool.My.MySettings
            Get
                Return Global.TransferTool.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
