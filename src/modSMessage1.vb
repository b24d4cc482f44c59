' Shared data-access helpers and globals for WinForms code that can run against either SQL Server
' or a Jet database, with SqlVerFlag choosing the engine. Each method that opens its own
' connection reads PwsSourceString, either as a SQL Server connection string or as the Jet data
' source behind the Jet OLE DB 4.0 provider. SA000_設定連線 opens a fresh connection and returns an
' open reader, handing the connection back through its ByRef argument; the list-loading subs read
' from it and then close both. SqlCommandFun runs one statement on its own short-lived connection,
' while the 交易 variants run on a connection and transaction the caller already holds.
Imports System.Data.SqlClient

Module modSMessage1
    Public UserName As String
    Public LanguageId As String

    Public PwsSourceString As String '連線字串
    Public DatStr As String
    Public Nstring As String
    ''' <summary>
    ''' Defaults to the SQL Server branch everywhere, so Jet is used only if this is set False
    ''' before MAIN1 and any connecting call.
    ''' </summary>
    Public SqlVerFlag As Boolean = True
    Public Fun As Int16 = 0


    ''' <summary>
    ''' Run this before building any SQL that uses DatStr or Nstring. DatStr is the date-literal
    ''' delimiter: a quote for SQL Server, # for Jet. Nstring is the N prefix for Unicode literals
    ''' on SQL Server, and empty for Jet, whose SQL has no N'' literals.
    ''' </summary>
    Public Sub MAIN1()
        If SqlVerFlag = True Then

            DatStr = "'"
            Nstring = "N"
        Else

            DatStr = "#"
            Nstring = ""
        End If
    End Sub

    Public Function NoNull(ByVal CSTRS As Object) As String
        Try
            ' DBNull and Nothing both become an empty string; any other value is trimmed, and a
            ' value that fails the string conversion inside Trim also ends up as an empty string
            ' through the Catch.
            If IsDBNull(CSTRS) = True Or CSTRS Is Nothing Then
                NoNull = ""
            Else
                NoNull = Trim(CSTRS)
            End If
        Catch ex As Exception
            NoNull = ""
        End Try
    End Function

    Public Sub FromSize(ByVal F As Form) 'XP---
        Dim Height, Width
        Width = Screen.PrimaryScreen.Bounds.Width
        Height = Screen.PrimaryScreen.Bounds.Height
        ' Either dimension above 1024x768 gives a centred 1000x700 window: on a 1920x1080 screen
        ' Left = (1920-1000)/2 = 460 and Top = (1080-700)/2 = 190. Only a screen no larger than
        ' 1024x768 maximizes the form.
        If Height > 768 Or Width > 1024 Then
            F.WindowState = FormWindowState.Normal 'XP --
            F.Width = 1000
            F.Height = 700
            F.Left = (Width - F.Width) / 2
            F.Top = (Height - F.Height) / 2
            F.BringToFront()
            ' Setting TopMost and letting pending messages run pushes the form above other
            ' windows, then TopMost is cleared so it behaves as a normal window afterwards.
            F.TopMost = True 'Sp1 --
            Application.DoEvents()
            F.TopMost = False
        Else
            F.WindowState = FormWindowState.Maximized 'XP --
        End If
    End Sub

    ''' <summary>
    ''' Runs ST on a connection and transaction the caller opened and owns; only the command is
    ''' disposed, so the caller still commits, rolls back and closes. Any failure shows the message
    ''' with the SQL text and returns False instead of throwing, so callers must check the result to
    ''' decide on a rollback.
    ''' </summary>
    Public Function Sql2CommandFun交易(ByVal ST As String, ByRef Conn As SqlClient.SqlConnection, ByRef Transaction As Object) As Boolean  'Sql 1.1

        Dim SqlComm As SqlCommand = Nothing
        Try
            SqlComm = New SqlClient.SqlCommand

            With SqlComm
                .Connection = Conn
                .CommandType = CommandType.Text
                .CommandText = ST
                .Transaction = Transaction
                .ExecuteScalar()

            End With
            Sql2CommandFun交易 = True
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ST)  '2015.02.05
            Sql2CommandFun交易 = False

        Finally
            If SqlComm IsNot Nothing Then SqlComm.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Jet counterpart of Sql2CommandFun交易 with the same ownership rules; its error message omits
    ''' the SQL text.
    ''' </summary>
    Public Function JetCommandFun交易(ByVal ST As String, ByRef Conn As OleDb.OleDbConnection, ByRef Transaction As Object) As Boolean
        Dim JetComm As OleDb.OleDbCommand = Nothing
        Try
            JetComm = New OleDb.OleDbCommand

            With JetComm
                .Connection = Conn
                .CommandType = CommandType.Text
                .Transaction = Transaction
                .CommandText = ST
                .ExecuteScalar()
            End With
            JetCommandFun交易 = True
        Catch ex As Exception
            MsgBox(ex.Message)
            JetCommandFun交易 = False

        Finally
            If JetComm IsNot Nothing Then JetComm.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Long-lived connections kept open by OpenConn, one per engine.
    ''' </summary>
    Public TelverelConn As SqlConnection '物件
    Public OledbConn As OleDb.OleDbConnection
    '----------------
    Public Sub 載入部門清單(ByVal Combox As ComboBox)
        Dim Rs
        Dim Conn
        Dim St As String
        St = "Select DISTINCT EL17A8 From D043_Personnel_Main Order By EL17A8"
        Combox.Items.Clear()
        Rs = Nothing
        Conn = Nothing

        Try

            Rs = SA000_設定連線(St, Conn)
            ' If SA000_設定連線 failed it returns Nothing, so Read raises a NullReferenceException
            ' that lands in the first Catch and is shown to the user.
            While Rs.read()
                If NoNull(Rs("EL17A8")) <> "" Then
                    Combox.Items.Add(NoNull(Rs("EL17A8")))
                End If
            End While

        Catch ex As NullReferenceException
            MessageBox.Show(ex.Message)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            ' The reader and the connection come back open from SA000_設定連線, so this sub owns
            ' closing both.
            If Rs IsNot Nothing Then Rs.close()
            If Conn IsNot Nothing Then Conn.close()
        End Try


    End Sub

    ''' <summary>
    ''' Opens a new connection on every call and returns an open data reader (or Nothing on
    ''' failure); conn is passed ByRef so the caller receives the connection and must close it after
    ''' closing the reader.
    ''' </summary>
    Public Function SA000_設定連線(ByVal A As String, ByRef conn As Object) 'As Object Sql 2014/07/18
        Dim cmmd As Object = Nothing
        Dim result As Object = Nothing
        Dim rerun As Boolean

        Try
            If SqlVerFlag = True Then

                conn = New SqlConnection(PwsSourceString)
                conn.Open()

                cmmd = New SqlCommand(A, conn)
                cmmd.ExecuteNonQuery()
                result = cmmd.ExecuteReader
            Else
                Dim OB As New OleDb.OleDbConnectionStringBuilder
                OB.Provider = "Microsoft.Jet.OLEDB.4.0"
                OB.DataSource = PwsSourceString
                conn = New OleDb.OleDbConnection(OB.ConnectionString)
                conn.Open()

                cmmd = New OleDb.OleDbCommand(A, conn)
                cmmd.ExecuteNonQuery()
                result = cmmd.ExecuteReader
            End If

            cmmd = Nothing ' 2015.04.09
            Return result
        Catch ex As SqlException
            If conn IsNot Nothing Then conn.Close()
            ' A SqlException closes the connection and offers a retry; answering Yes calls this
            ' function again with the same SQL, which replaces conn. Declining, or a retry that
            ' also fails, returns Nothing.
            rerun = MsgBox(ex.Message & vbCrLf & "(可能是主機睡著了，或太久沒動 SQL 的安全機制切斷這個連線。) " & vbCrLf & "您是否要重試一次 ? ", MsgBoxStyle.YesNo) = MsgBoxResult.Yes
            If rerun = True Then
                result = SA000_設定連線(A, conn)
                If result IsNot Nothing Then
                    Return result
                End If
            End If
            Return Nothing
        Catch ex As Exception
            If conn IsNot Nothing Then conn.Close()
            MsgBox(ex.Message & vbCrLf & "語法:" & A)
            Return Nothing
        End Try

    End Function

    '-------------------------------------------------------------------------------
    '打開連線
    Public Function OpenConn() As Boolean
        ' Opens the shared connection for the chosen engine only when it is closed, and returns
        ' True if it is already in another state. SQL Server failures return False with no
        ' message, while Jet failures show one.
        If SqlVerFlag = True Then
            If TelverelConn Is Nothing Then TelverelConn = New SqlConnection
            If TelverelConn.State = ConnectionState.Closed Then
                Try
                    TelverelConn.ConnectionString = PwsSourceString
                    TelverelConn.Open()
                    OpenConn = True
                Catch ex As Exception
                    OpenConn = False

                End Try
            Else
                OpenConn = True
            End If
        Else
            Try
                Dim OB As New OleDb.OleDbConnectionStringBuilder()
                OB.Provider = "Microsoft.Jet.OLEDB.4.0"
                OB.DataSource = PwsSourceString
                ' The Jet connection is built only the first time, so a later change to
                ' PwsSourceString does not reach an existing OledbConn.
                If OledbConn Is Nothing Then OledbConn = New OleDb.OleDbConnection(OB.ConnectionString)

                If OledbConn.State = ConnectionState.Closed Then OledbConn.Open()
                OpenConn = True

            Catch ex As Exception
                MsgBox(ex.Message)
                OpenConn = False

            End Try
        End If
    End Function
    '-------------------------------------------------------------
    '載入員工資料
    Public Sub 載入員工資料(ByVal listBo As Object, ByVal Department As String)
        Dim Dpstr As String
        Dim Rs
        Dim Conn
        Dim ST As String
        Dpstr = ""
        ' Department is trimmed before the Try, so a Nothing argument raises outside the error
        ' handling.
        Department = Department.Trim
        Select Case Department
            ' The eight listed spellings map to one filter that matches any of the four prefixes
            ' in either EL17A8 or EL17A0.
            Case "業務", "營業", "业务", "营业", "業務部", "營業部", "业务部", "营业部"
                Dpstr = " ( EL17A8 LIKE  '業務%' OR  EL17A8 LIKE  '營業%' OR  EL17A8 LIKE  '业务%'  OR  EL17A8 LIKE  '营业%'  or EL17A0 LIKE  '業務%' OR  EL17A0 LIKE  '營業%' OR  EL17A0 LIKE  '业务%'  OR  EL17A0 LIKE  '营业%' )  AND "
            Case ""
                Dpstr = ""
            Case Else
                ' Other names become a prefix match with single quotes doubled; on SQL Server
                ' "A'B" gives " ( EL17A8 LIKE N'A''B%')  AND ", which relies on MAIN1 having set
                ' Nstring.
                Dpstr = " ( EL17A8 LIKE " & Nstring & "'" & Department.Replace("'", "''") & "%')  AND "
        End Select

        ' Dpstr ends with AND, so the EL17A13 empty-or-null condition always applies; an empty
        ' department leaves only that condition.
        ST = "Select DISTINCT  EL17A2  From D043_Personnel_Main  Where" & Dpstr & "  (EL17A13 is null Or EL17A13 ='' ) "

        Rs = Nothing
        Conn = Nothing

        Try
            Rs = SA000_設定連線(ST, Conn)

            listBo.Items.Clear()
            While Rs.Read()
                If NoNull(Rs("EL17A2")) <> "" Then
                    listBo.Items.Add(NoNull(Rs("EL17A2")))
                End If
            End While
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & "模組:載入員工資料")
        Finally
            If Rs IsNot Nothing Then Rs.CLOSE()
            If Conn IsNot Nothing Then Conn.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Each call opens and closes its own connection for the chosen engine and returns True once
    ''' the statement has run.
    ''' </summary>
    Public Function SqlCommandFun(ByVal ST As String) As Boolean 'Sql 2014/07/18
        If SqlVerFlag = True Then

            Try

                Using SqlConn As New SqlClient.SqlConnection(PwsSourceString)
                    SqlConn.Open()
                    Dim SqlComm As SqlCommand
                    SqlComm = New SqlClient.SqlCommand
                    With SqlComm
                        .Connection = SqlConn
                        .CommandType = CommandType.Text
                        .CommandText = ST
                        .ExecuteScalar()

                        .Dispose()

                        SqlConn.Close()
                    End With
                End Using
                SqlCommandFun = True
            Catch ex As SqlException
                If MsgBox(ex.Message & vbCrLf & "(可能是主機睡著了，或太久沒動， SQL 的安全機制切斷這個連線。) " & vbCrLf & "您是否要重試一次 ? ", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    ' Yes reruns the whole call with the same SQL. No leaves the Boolean result at
                    ' its default, so the function returns False.
                    SqlCommandFun = SqlCommandFun(ST)
                End If
            Catch ex As Exception
                MsgBox(ex.Message & vbCrLf & ST)
                SqlCommandFun = False

            End Try
        Else
            Try
                Dim OB As New OleDb.OleDbConnectionStringBuilder()
                OB.Provider = "Microsoft.Jet.OLEDB.4.0"
                OB.DataSource = PwsSourceString

                Using OledbConn As New OleDb.OleDbConnection(OB.ConnectionString)
                    OledbConn.Open()
                    Dim JetComm As OleDb.OleDbCommand
                    JetComm = New OleDb.OleDbCommand
                    With JetComm
                        .Connection = OledbConn
                        .CommandType = CommandType.Text
                        .CommandText = ST
                        .ExecuteScalar()
                        .Dispose()
                    End With
                End Using
                SqlCommandFun = True

            Catch ex As Exception
                MsgBox(ex.Message)
                SqlCommandFun = False
            End Try
        End If
    End Function
End Module
