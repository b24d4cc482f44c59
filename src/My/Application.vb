Namespace My
    ''' <summary>
    ''' SMessage.exe "<connection string>" "<user name>" [<language id>]: the startup sets the
    ''' globals and runs MAIN1 before any SQL, then opens the History Messages screen; the
    ''' application ends when that screen closes.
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
