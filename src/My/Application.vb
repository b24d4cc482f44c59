Namespace My
    ''' <summary>
    ''' Starts the History Messages screen: SMessage.exe "連線字串" "使用者" [語系], then MAIN1
    ''' before any SQL. The application ends when the screen closes.
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SMessage.My.Forms.F025_歷史訊息
        End Sub

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            PwsSourceString = e.CommandLine(0)
            UserName = e.CommandLine(1)
            If e.CommandLine.Count > 2 Then LanguageId = e.CommandLine(2)
            MAIN1()
        End Sub
    End Class
End Namespace
