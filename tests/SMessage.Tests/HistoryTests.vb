''' <summary>The History Messages screen, F025_歷史訊息, and the start that opens it.</summary>
Public Class HistoryTests
    ''' <summary>
    ''' Tests F025_歷史訊息 in the same steps for each case. Connect empties the two tables and runs
    ''' MAIN1, AddMessage puts rows in, Open sets UserName before the screen is built and shown, and
    ''' Shown reads the bound table back as text. A Dialogs object is created before the screen, so
    ''' each message box the screen raises is answered and its text kept. The tests then check those
    ''' texts, the grid and the rows left in the database. The first test instead runs the startup
    ''' itself through MyApplication.Main.
    ''' </summary>
    Private Shared Function Open(ByVal user As String) As F025_歷史訊息
        UserName = user
        Dim screen As New F025_歷史訊息
        screen.Show()
        Return screen
    End Function

    ''' <summary>
    ''' Reads the DataTable bound to the grid in its row order, passing each cell through NoNull.
    ''' The sort tests therefore see the order in which the rows were loaded, not any sort a view
    ''' might apply.
    ''' </summary>
    Private Shared Function Shown(ByVal screen As F025_歷史訊息, ByVal column As String) As String()
        Return CType(screen.dgMessage.DataSource, DataTable).Rows.Cast(Of DataRow)().Select(Function(row) NoNull(row(column))).ToArray()
    End Function

    <Fact>
    Public Sub StartOpensTheScreenForTheUserAndDatabaseGiven()
        Connect("乙")
        AddMessage("甲", Now, "乙")
        AddMessage("甲", Now, "丙")
        ' Clearing the globals after Connect means the values asserted below can only come from
        ' the startup reading the command line and running MAIN1.
        PwsSourceString = Nothing
        UserName = Nothing
        DatStr = Nothing
        Dim receivers As String() = Nothing
        Dim title As String = Nothing
        ' Main runs the message loop and returns only when the screen closes. The check therefore
        ' runs from this Timer on the same thread, about 300 ms in: it reads the one open screen
        ' and then closes it, which lets Main return. Single fails if no screen, or more than one,
        ' is open.
        Dim clock As New Timer With {.Interval = 300}
        AddHandler clock.Tick, Sub()
                                   clock.Stop()
                                   Dim screen = Application.OpenForms.OfType(Of F025_歷史訊息)().Single()
                                   receivers = Shown(screen, "Receiver")
                                   title = screen.Text
                                   screen.Close()
                               End Sub
        clock.Start()
        ' Only two arguments are passed, so the startup leaves LanguageId unset. Only 乙's row may
        ' appear even though 丙 also has one.
        Global.SMessage.My.MyApplication.Main({Connection, "乙"})
        Assert.Equal({"乙"}, receivers)
        Assert.Equal("歷史訊息", title)
        Assert.Equal("'", DatStr)
    End Sub

    <Fact>
    Public Sub ReceiversSeeTheirOwnRowsAndTheSupervisorSeesAllAndMayDelete()
        ' The user given to Connect is not the one tested, because Open sets UserName again for
        ' each screen.
        Connect("")
        AddMessage("甲", Now, "乙")
        AddMessage("甲", Now, "丙")
        Using dialogs As New Dialogs()
            Dim screen = Open("乙")
            Assert.Equal({"乙"}, Shown(screen, "Receiver"))
            Assert.False(screen.Button1.Enabled)
            screen.Close()
            ' Both the traditional and the simplified spelling of the supervisor name must see
            ' every row and have 清除 enabled.
            For Each supervisor In {"總監督", "总监督"}
                screen = Open(supervisor)
                Assert.Equal(2, Shown(screen, "Receiver").Length)
                Assert.True(screen.Button1.Enabled)
                screen.Close()
            Next
            ' No message box may open while loading for any of these users.
            Assert.Empty(dialogs.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub ScreenShowsItsTextsAndColumnHeaders()
        Connect("乙")
        Using dialogs As New Dialogs()
            Dim screen = Open("乙")
            Assert.Equal({"清除", "查詢", "離開", "排序", "歷史訊息"}, {screen.Button1.Text, screen.Button2.Text, screen.Button3.Text, screen.Label1.Text, screen.MessageLabel.Text})
            Assert.Equal({"留言者", "留言時間", "閱讀時間"}, screen.ComboBox1.Items.Cast(Of String)())
            Assert.Equal({"留言者", "留言時間", "對象", "訊息內容", "閱讀時間"},
                         screen.dgMessage.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).Select(Function(c) c.HeaderText))
            screen.Close()
        End Using
    End Sub

    <Fact>
    Public Sub EachPeriodCountsWholeDaysBackFromToday()
        Connect("總監督")
        ' Noon keeps each row clear of the midnight boundaries, so the counts test whole-day
        ' cut-offs. Traced: RadioButton1 takes day 0 (1 row), 2 takes days 0 to 1 (2), 3 takes
        ' days 0 to 3 (3), 4 takes days 0 to 7 (5) and 5 takes days 0 to 365 (7). Each leaves out
        ' the next row back.
        For Each daysBack In {0, 1, 3, 4, 7, 8, 365, 366}
            AddMessage("甲", Today.AddDays(-daysBack).AddHours(12), "乙")
        Next
        Using dialogs As New Dialogs()
            Dim screen = Open("總監督")
            Dim counts As New List(Of Integer)
            For Each period In {screen.RadioButton1, screen.RadioButton2, screen.RadioButton3, screen.RadioButton4, screen.RadioButton5}
                period.Checked = True
                screen.Button2.PerformClick()
                counts.Add(Shown(screen, "Sender").Length)
            Next
            Assert.Equal({1, 2, 3, 5, 7}, counts)
            screen.Close()
        End Using
    End Sub

    <Fact>
    Public Sub TheChosenOrderSortsTheRows()
        Connect("總監督")
        ' The sent and read hours are arranged so that each order gives a different sequence. By
        ' sender it is a, b, c; by sent time c(1), a(2), b(3); by read time b(1), c(2), a(3).
        AddMessage("b", Today.AddHours(3), "乙", Today.AddHours(1))
        AddMessage("c", Today.AddHours(1), "乙", Today.AddHours(2))
        AddMessage("a", Today.AddHours(2), "乙", Today.AddHours(3))
        Using dialogs As New Dialogs()
            Dim screen = Open("總監督")
            Assert.Equal({"a", "b", "c"}, Shown(screen, "Sender"))
            screen.ComboBox1.SelectedIndex = 1
            screen.Button2.PerformClick()
            Assert.Equal({"c", "a", "b"}, Shown(screen, "Sender"))
            screen.ComboBox1.SelectedIndex = 2
            screen.Button2.PerformClick()
            Assert.Equal({"b", "c", "a"}, Shown(screen, "Sender"))
            ' The items as this form's resources in another language would give them.
            screen.ComboBox1.Items.Clear()
            ' With items of other text, index 1 still sorts by sent time, so the order follows the
            ' selected index rather than the item's words.
            screen.ComboBox1.Items.AddRange({"Sender", "Sent", "Read"})
            screen.ComboBox1.SelectedIndex = 1
            screen.Button2.PerformClick()
            Assert.Equal({"c", "a", "b"}, Shown(screen, "Sender"))
            screen.Close()
        End Using
    End Sub

    ''' <summary>The supervisor's screen: the rows of these senders selected, then 清除 clicked.</summary>
    Private Shared Function Clear(ByVal ParamArray senders As String()) As F025_歷史訊息
        Dim screen = Open("總監督")
        ' The selection is cleared first so that only the named senders' rows end up selected;
        ' with no senders, no row is selected.
        screen.dgMessage.ClearSelection()
        For Each row As DataGridViewRow In screen.dgMessage.Rows
            row.Selected = senders.Contains(NoNull(row.Cells("Sender").Value))
        Next
        screen.Button1.PerformClick()
        Return screen
    End Function

    <Fact>
    Public Sub DeleteAsksFirstThenNeedsASelection()
        Connect("總監督")
        AddMessage("a", Now, "乙")
        Using dialogs As New Dialogs(DialogResult.Yes)
            Dim screen = Clear()
            ' The confirmation comes before the selection check. The Yes is used on 確定要清除這些歷史訊息,
            ' the second box is answered by the default No, and the single row remains.
            Assert.Equal({"確定要清除這些歷史訊息", "請先選取要刪除的資料。"}, dialogs.Texts)
            Assert.Equal(1L, CLng(Execute("SELECT COUNT(*) FROM D024_Immediate_Communication")))
            screen.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSelectedRowsAndReloads()
        Connect("總監督")
        For Each sender In {"a", "b", "c"}
            AddMessage(sender, Now, "乙")
        Next
        Using dialogs As New Dialogs(DialogResult.Yes, DialogResult.Yes)
            Dim screen = Clear("a", "c")
            ' Two Yes answers meet two boxes. The grid and the table both holding only b show that
            ' a and c were deleted and the screen reloaded.
            Assert.Equal(2, dialogs.Texts.Count)
            Assert.Equal({"b"}, Shown(screen, "Sender"))
            Assert.Equal("b", Execute("SELECT Sender FROM D024_Immediate_Communication"))
            screen.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AFailingDeleteRollsBackTheRowsAlreadyDeleted()
        Connect("總監督")
        For Each sender In {"a", "b", "c"}
            AddMessage(sender, Now, "乙")
        Next
        ' The stand-in runs SQLite: this trigger refuses any delete once a row is gone.
        Execute("CREATE TRIGGER refuse BEFORE DELETE ON D024_Immediate_Communication WHEN (SELECT COUNT(*) FROM D024_Immediate_Communication) < 3 BEGIN SELECT RAISE(ABORT, 'refused'); END")
        Try
            Using dialogs As New Dialogs(DialogResult.Yes, DialogResult.Yes, DialogResult.OK)
                Dim screen = Clear("a", "c")
                ' The first delete passes with 3 rows present, and the second meets 2 rows and is
                ' refused. OK answers the error box, and the grid still showing 3 rows means the
                ' first delete was undone too.
                Assert.Contains("refused", dialogs.Texts.Last())
                Assert.Equal(3, Shown(screen, "Sender").Length)
                screen.Close()
            End Using
            ' Counting on TelverelConn rather than a new connection would also show a delete left
            ' uncommitted on it, since a connection sees its own open changes.
            Using count As New SqlCommand("SELECT COUNT(*) FROM D024_Immediate_Communication", TelverelConn)
                Assert.Equal(3L, CLng(count.ExecuteScalar()))
            End Using
        Finally
            ' The trigger stays in the database file across tests, so it is dropped even when an
            ' assertion fails.
            Execute("DROP TRIGGER refuse")
        End Try
    End Sub

    <Fact>
    Public Sub CloseClosesTheScreen()
        Connect("乙")
        Using dialogs As New Dialogs()
            Dim screen = Open("乙")
            ' 離開 must close the screen and dispose it, not merely hide it.
            screen.Button3.PerformClick()
            Assert.True(screen.IsDisposed)
        End Using
    End Sub
End Class
