Namespace My

    Partial Friend Class MyApplication

        Public Sub New()
            ' LastScan and LastURL, which the form sets, are saved when the program exits.
            Me.SaveMySettingsOnExit = True
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            ' The form's default instance, not a new one, becomes the main form.
            Me.MainForm = Global.ScanCircle.Main
        End Sub

    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.ScanCircle.Settings
            Get
                Return Global.ScanCircle.Settings.Default
            End Get
        End Property

    End Module

End Namespace
