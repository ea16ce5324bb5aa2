Namespace My

    ''' <summary>
    ''' The application framework starts the program with frmMain as its main form.
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.FSXNative3D.frmMain
        End Sub
    End Class

    ''' <summary>
    ''' My.Settings, as MySettings.Designer.vb calls it.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.FSXNative3D.My.MySettings
            Get
                Return Global.FSXNative3D.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
