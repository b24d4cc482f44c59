''' <summary>The shared database helpers of modSMessage1.</summary>
Public Class ModuleTests
    ''' <summary>
    ''' Each test starts from Connect, with empty tables and the globals that MAIN1 sets. It fills
    ''' D043_Personnel_Main through AddEmployee, whose fourth value goes to EL17A13 as null when
    ''' left out. It then calls one helper and checks what that helper fills, returns or shows in
    ''' message boxes.
    ''' </summary>
    Private Shared Sub AddEmployee(ByVal code As String, ByVal name As String, ByVal department As String, Optional ByVal leaving As String = Nothing)
        Execute("INSERT INTO D043_Personnel_Main (EL17A0, EL17A2, EL17A8, EL17A13) VALUES (@p0, @p1, @p2, @p3)", code, name, department, leaving)
    End Sub

    Private Shared Function Count(ByVal table As String) As Long
        Return CLng(Execute("SELECT COUNT(*) FROM " & table))
    End Function

    <Fact>
    Public Sub DepartmentListIsDistinctSortedAndSkipsBlanks()
        Connect("乙")
        ' A duplicate, a blank of spaces and a null must all be dropped, and the expected list is
        ' ascending with Latin before CJK.
        For Each department In {"Sales", "業務一課", "Admin", "Sales", "  ", Nothing}
            AddEmployee("A", "x", department)
        Next
        Dim list As New ComboBox
        Using dialogs As New Dialogs()
            載入部門清單(list)
            Assert.Empty(dialogs.Texts)
        End Using
        Assert.Equal({"Admin", "Sales", "業務一課"}, list.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub EmployeeListMatchesPrefixSalesAliasesOrEveryoneStillEmployed()
        Connect("乙")
        AddEmployee("A01", "王'一", "O'Neil部")
        ' An empty EL17A13 keeps 李二 listed, while 陳四's 離職 keeps that row out of every list.
        AddEmployee("A02", "李二", "業務一課", "")
        AddEmployee("营业03", "张三", "总务")
        AddEmployee("A04", "陳四", "業務二課", "離職")
        AddEmployee("A05", "林五", "研發")
        Dim list As New ListBox
        Dim names = Function(department As String)
                        載入員工資料(list, department)
                        Return list.Items.Cast(Of String)().OrderBy(Function(name) name).ToArray()
                    End Function
        Using dialogs As New Dialogs()
            Assert.Equal({"王'一"}, names("O'Neil"))
            ' The sales names, in either script and with spaces around them, give the same two
            ' people. One is 李二 of 業務一課; the other is 张三, whose department is 总务 but whose code
            ' starts with 营业.
            Assert.Equal({"张三", "李二"}, names("營業部"))
            Assert.Equal({"张三", "李二"}, names(" 业务 "))
            ' An empty department lists everyone except 陳四.
            Assert.Equal({"张三", "李二", "林五", "王'一"}, names(""))
            Assert.Empty(dialogs.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub SqlCommandFunRunsAStatementOrShowsTheRejection()
        Connect("乙")
        AddEmployee("A01", "王一", "研發")
        Using dialogs As New Dialogs(DialogResult.No)
            Assert.True(SqlCommandFun("DELETE FROM D043_Personnel_Main"))
            Assert.Equal(0L, Count("D043_Personnel_Main"))
            Assert.False(SqlCommandFun("DELETE FROM NoSuchTable"))
            ' The successful statement opens no box. The failing one returns False and opens
            ' exactly one box, whose text names the missing table.
            Assert.Contains("NoSuchTable", Assert.Single(dialogs.Texts))
        End Using
    End Sub

    <Fact>
    Public Sub ReaderComesBackOpenWithItsConnection()
        Connect("乙")
        AddEmployee("A01", "王一", "研發")
        Dim conn As Object = Nothing
        Dim reader = SA000_設定連線("SELECT EL17A2 FROM D043_Personnel_Main", conn)
        ' The connection comes back through the ByRef argument and stays open for the reader, so
        ' the caller closes both.
        Assert.Equal(ConnectionState.Open, CType(conn, SqlConnection).State)
        Assert.True(reader.Read())
        Assert.Equal("王一", reader("EL17A2"))
        reader.Close()
        conn.Close()
    End Sub

    <Fact>
    Public Sub StatementsInTheCallersTransactionCommitOrRollBack()
        Connect("乙")
        AddEmployee("A01", "王一", "研發")
        Assert.True(OpenConn())
        Using dialogs As New Dialogs()
            ' Rollback runs first so the row is still there for the commit pass, which leaves 1
            ' row and then 0.
            For Each keep In {False, True}
                Dim transaction = TelverelConn.BeginTransaction(IsolationLevel.ReadCommitted)
                Assert.True(Sql2CommandFun交易("DELETE FROM D043_Personnel_Main", TelverelConn, transaction))
                If keep Then transaction.Commit() Else transaction.Rollback()
                Assert.Equal(If(keep, 0L, 1L), Count("D043_Personnel_Main"))
            Next
            Assert.Empty(dialogs.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub JetModeBuildsNoUnicodePrefix()
        SqlVerFlag = False
        Try
            MAIN1()
            Assert.Equal({"#", ""}, {DatStr, Nstring})
        Finally
            ' MAIN1 runs again with SqlVerFlag True, so later tests find the globals as Connect's
            ' MAIN1 sets them.
            SqlVerFlag = True
            MAIN1()
        End Try
    End Sub
End Class
