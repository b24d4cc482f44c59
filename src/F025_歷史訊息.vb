' Shows the message history stored in the D024_Immediate_Communication table in a grid, and lets
' the supervisor account delete selected entries. Load builds the grid columns, sets access by
' UserName and runs 查詢. 查詢 turns the date-range radio buttons and the sort combo box into SQL for
' SQL Server or Access, chosen by SqlVerFlag. The search button and 清除資料 both end by calling 查詢,
' so the grid is reloaded after a search or a delete attempt. Deletion depends on the hidden colID
' column added by SetGrid, and all the deletes run in one transaction on the shared connection
' opened by OpenConn.
Option Explicit On
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Globalization
Imports System.Data.OleDb

Public Class F025_歷史訊息

    Private Sub F025_歷史訊息_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.picTitlePictue.Image = My.Forms.G002_即時訊息監測.picTitlePictue.Image
        FromSize(Me)
        SetGrid()
        ' Only the supervisor name, in traditional or simplified script, may delete history. The
        ' same test in 查詢 also lets that account see messages for every receiver.
        If UserName = "總監督" Or UserName = "总监督" Then
            Button1.Enabled = True
        Else
            Button1.Enabled = False
        End If
        ' Today's range is the default, so the first load lists only messages sent today.
        RadioButton1.Checked = True
        Call 查詢()
    End Sub

    Public Sub SetGrid()
        ' Columns are declared by hand rather than generated, so only these six fields appear even
        ' though 查詢 selects every column of the table.
        dgMessage.AutoGenerateColumns = False
        dgMessage.AllowUserToDeleteRows = True
        dgMessage.MultiSelect = True
        dgMessage.RowHeadersWidth = 23
        dgMessage.RowTemplate.Height = 25

        Dim colSender As New DataGridViewTextBoxColumn
        With colSender
            .DataPropertyName = "Sender"
            .HeaderText = My.Resources.留言者
            .Name = "Sender"
            .ReadOnly = True
            .Width = 100
            dgMessage.Columns.Add(colSender)
        End With
        Dim colSenderDate As New DataGridViewTextBoxColumn
        With colSenderDate
            .DataPropertyName = "SenderDate"
            .HeaderText = My.Resources.留言時間
            .Name = "SenderDate"
            .ReadOnly = True
            .Width = 100
            dgMessage.Columns.Add(colSenderDate)
        End With
        Dim colReceiver As New DataGridViewTextBoxColumn
        With colReceiver
            .DataPropertyName = "Receiver"
            .HeaderText = My.Resources.對象
            .Name = "Receiver"
            .ReadOnly = True
            .Width = 100
            dgMessage.Columns.Add(colReceiver)
        End With
        Dim colMessage As New DataGridViewTextBoxColumn
        With colMessage
            .DataPropertyName = "Message"
            .HeaderText = My.Resources.訊息內容
            .Name = "Message"
            .ReadOnly = True
            .Width = 450
            dgMessage.Columns.Add(colMessage)
        End With
        Dim colReadDate As New DataGridViewTextBoxColumn
        With colReadDate
            .DataPropertyName = "ReadDate"
            .HeaderText = My.Resources.閱讀時間
            .Name = "ReadDate"
            .ReadOnly = True
            .Width = 100
            dgMessage.Columns.Add(colReadDate)
        End With
        ' 清除資料 reads this hidden ID column by the name colID to build each delete, so removing or
        ' renaming it breaks deletion.
        Dim colIdColumn As New DataGridViewTextBoxColumn
        With colIdColumn
            .DataPropertyName = "ID"
            .HeaderText = "ID"
            .Name = "colID"
            .ReadOnly = True
            .Width = 100
            .Visible = False
            dgMessage.Columns.Add(colIdColumn)
        End With
    End Sub

    ''' <summary>
    ''' Builds and runs the history query, then binds the result table to dgMessage. The start date
    ''' comes from the checked radio button and the end is always today. The supervisor sees all
    ''' receivers; everyone else sees only rows addressed to UserName.
    ''' </summary>
    Public Sub 查詢()
        Dim SQLa As String
        Dim ds As DataSet
        Dim tn As String
        Dim daterange As String
        Dim endDay As String = Format(Now, "yyyyMMdd")
        Dim orderString As String
        Dim whereString As String
        Dim todayMidnight As Date
        Dim byReceiver As Boolean = False
        ' Today's midnight is the base for the day offsets below, so each start date falls on a
        ' whole calendar day.
        todayMidnight = CDate(Format(Now, "yyyy/MM/dd"))
        Me.Cursor = Cursors.WaitCursor
        ' With RadioButton3 the start is three days before today's midnight, so the range covers
        ' four calendar days counting today. If none of the first four buttons is checked, the
        ' range falls back to 365 days.
        If RadioButton1.Checked Then
            daterange = Format(Now, "yyyy/MM/dd")
        ElseIf RadioButton2.Checked Then
            daterange = Format(DateAdd("d", -1, todayMidnight), "yyyy/MM/dd")
        ElseIf RadioButton3.Checked Then
            daterange = Format(DateAdd("d", -3, todayMidnight), "yyyy/MM/dd")
        ElseIf RadioButton4.Checked Then
            daterange = Format(DateAdd("d", -7, todayMidnight), "yyyy/MM/dd")
        Else
            daterange = Format(DateAdd("d", -365, todayMidnight), "yyyy/MM/dd")
        End If

        ' CONVERT style 112 gives yyyymmdd text, so both ends are reduced to eight digits and
        ' compared as strings. Fixed-width digits make string order match date order, and the time
        ' of day is ignored.
        If SqlVerFlag Then
            daterange = Replace(daterange, "/", "")
            whereString = " ('" & endDay & "' >= CONVERT(NCHAR(8),SenderDate,112)  AND '" & daterange & "' <= CONVERT(Nchar(8),SenderDate,112)  ) "
        Else
            ' Jet compares real date values, so the range runs from the first second of the start
            ' day to the last second of today, inside # date literals.
            daterange = daterange & " 00:00:00"
            endDay = Format(todayMidnight, "yyyy/MM/dd") & " 23:59:59"
            whereString = "( SenderDate  >= #" & daterange & "#  AND  SenderDate <= #" & endDay & "#  ) "
        End If

        ' Matched by the item's place in the list, so item text read from resources in another
        ' language sorts the same; any other text sorts by Sender.
        Select Case ComboBox1.FindStringExact(ComboBox1.Text)
            Case 1 ' 留言時間
                orderString = " Order By SenderDate"
            Case 2 ' 閱讀時間
                orderString = " Order By ReadDate"
            Case Else
                orderString = " Order By Sender"
        End Select

        ' Only the supervisor query starts its own WHERE. The other query already has a WHERE on
        ' Receiver, so its date filter is joined with AND.
        If UserName = "總監督" Or UserName = "总监督" Then
            If Not whereString = "" Then whereString = " WHERE " & whereString
            SQLa = "Select D024_Immediate_Communication.* From D024_Immediate_Communication " & whereString & orderString
        Else
            If Not whereString = "" Then whereString = " AND " & whereString
            byReceiver = True
            ' SQL Server binds the named @Receiver once for both occurrences. OleDb placeholders
            ' are positional, which is why the Access branch adds two parameters in order and
            ' their names do not matter.
            If SqlVerFlag Then
                SQLa = "Select D024_Immediate_Communication.* From D024_Immediate_Communication " & _
                    "Where (Receiver=@Receiver OR Receiver=@Receiver) " _
                    & whereString & orderString
            Else
                SQLa = "Select D024_Immediate_Communication.* From D024_Immediate_Communication " & _
                    "Where (Receiver=? OR Receiver=?) " _
                    & whereString & orderString
            End If
        End If
        ds = New DataSet
        tn = "dMessage"

        Try
            If SqlVerFlag Then
                ' A new connection is opened for each query and closed by Using. The filled
                ' DataSet no longer needs it after Fill.
                Using cn As New SqlConnection(PwsSourceString)
                    cn.Open()
                    Dim da As New SqlDataAdapter(SQLa, cn)
                    da.SelectCommand.CommandTimeout = 120
                    If byReceiver Then da.SelectCommand.Parameters.AddWithValue("@Receiver", UserName)
                    da.Fill(ds, tn)
                    da.Dispose()
                    ' Binding a new table each time replaces the previous result instead of adding
                    ' to it.
                    dgMessage.DataSource = ds.Tables(tn)
                    dgMessage.Refresh()
                End Using
            Else
                ' For Access, PwsSourceString is given to the Jet provider as the database path,
                ' not as a full connection string.
                Dim b As New OleDb.OleDbConnectionStringBuilder
                b.Provider = "Microsoft.Jet.OLEDB.4.0"
                b.DataSource = PwsSourceString
                Using p As New OleDb.OleDbConnection(b.ConnectionString)
                    p.Open()
                    Dim da As New OleDbDataAdapter(SQLa, p)
                    da.SelectCommand.CommandTimeout = 120
                    If byReceiver Then
                        da.SelectCommand.Parameters.AddWithValue("@Receiver1", UserName)
                        da.SelectCommand.Parameters.AddWithValue("@Receiver2", UserName)
                    End If
                    da.Fill(ds, tn)
                    da.Dispose()
                    dgMessage.DataSource = ds.Tables(tn)
                    dgMessage.Refresh()
                End Using
            End If
        Catch ex As Exception
            ' On failure the error text is shown and the grid stays bound to its previous table.
            MsgBox(ex.Message)
        End Try

        ' Reached after success or after a caught error, so the wait cursor set above is cleared
        ' in both cases.
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Call 查詢()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    Private Sub F025_歷史訊息_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' When Fun is nonzero, closing this form ends the whole application. End stops execution
        ' at once, so no further form events run.
        If Fun <> 0 Then
            Application.Exit()
            End
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' 清除資料 asks for its own confirmation as well, so the user confirms twice before anything
        ' is deleted.
        If MsgBox("確定要清除這些歷史訊息", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
            Exit Sub
        End If

        Call 清除資料()
    End Sub

    ''' <summary>
    ''' Deletes the selected grid rows from the table in one transaction on the shared connection,
    ''' then reloads the grid.
    ''' </summary>
    Public Sub 清除資料()
        Dim CommandStr As String
        Dim intcount As Short
        Dim Tranx As Object

        If dgMessage.SelectedRows.Count = 0 Then  '判斷使用者是否已經選取行
            MsgBox("請先選取要刪除的資料。")
            Exit Sub
        End If

        If MsgBox("確認刪除所選擇的歷史訊息嗎?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub '是否執行之確認

        CommandStr = ""
        ' OpenConn must leave TelverelConn or OledbConn open, because BeginTransaction is called
        ' on it right after.
        Call OpenConn()
        If SqlVerFlag Then
            Tranx = TelverelConn.BeginTransaction(IsolationLevel.ReadCommitted) '使用 SQL Server
        Else
            Tranx = OledbConn.BeginTransaction(IsolationLevel.ReadCommitted) '使用 Access
        End If
        Try
            For intcount = 0 To dgMessage.SelectedRows.Count - 1
                ' The hidden ID cell passes through Val, so the key is inserted as a number. For
                ' an ID of 42 the command is "Delete FROM D024_Immediate_Communication WHERE ID
                ' =42".
                CommandStr = "Delete FROM D024_Immediate_Communication WHERE ID =" & Val(NoNull(dgMessage.SelectedRows(intcount).Cells("colID").Value))
                If SqlVerFlag Then '假如是使用 SQL Server
                    ' Each delete runs inside the same transaction. If any one reports failure,
                    ' all earlier deletes are rolled back as well. Exit Sub still runs the Finally
                    ' block, so the grid is reloaded.
                    If Not Sql2CommandFun交易(CommandStr, TelverelConn, Tranx) Then '刪除失敗就回存
                        Tranx.Rollback()
                        Exit Sub
                    End If
                Else '若不是使用 SQL Server就是使用 Access
                    If Not JetCommandFun交易(CommandStr, OledbConn, Tranx) Then
                        Tranx.Rollback()
                        Exit Sub
                    End If
                End If
            Next

            ' Commit runs only after the delete for every selected row has succeeded, so the
            ' removal is all or nothing.
            Tranx.Commit() '完成整個"交易"，寫入資料表

        Catch ex As Exception
            ' An exception from any delete rolls back the whole batch before the error is shown.
            Tranx.Rollback()
            MessageBox.Show(ex.Message, "更新錯誤", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            查詢()
        End Try
    End Sub
    Public Sub New()

        ' 此為開啟 Windows Form 設計工具所需的方法呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定
        If LanguageId <> "" Then
            ' The UI culture is set after InitializeComponent, so it applies to My.Resources texts
            ' looked up later, such as the grid headers built in SetGrid during Load. It stays in
            ' effect on this thread afterwards.
            Thread.CurrentThread.CurrentUICulture = New CultureInfo(LanguageId)
        End If
    End Sub

    Private Sub dgMessage_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgMessage.CellContentClick

    End Sub
End Class
