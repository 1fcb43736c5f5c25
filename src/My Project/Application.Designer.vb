Namespace My

    'The start: the application framework shows the default instance of frmGNISExtract, which
    'GNISExtractData also reaches through frmGNISExtract.
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.GNISExtract.frmGNISExtract
        End Sub
    End Class
End Namespace
