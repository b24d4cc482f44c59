Imports System.Reflection

''' <summary>The database of the SQL Server stand-in that tests/run.sh starts.</summary>
Friend Module TestDatabase
    Friend ReadOnly Connection As String = If(Environment.GetEnvironmentVariable("SMESSAGE_CONNECTION"), "Data Source=127.0.0.1,14330;User ID=sa;Password=test")

    Friend Function Execute(ByVal sql As String, ByVal ParamArray values As Object()) As Object
        Using cn As New SqlConnection(Connection), cmd As New SqlCommand(sql, cn)
            cn.Open()
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Friend Sub AddMessage(ByVal sender As String, ByVal sent As Date, ByVal receiver As String, Optional ByVal read As Object = Nothing)
        Execute("INSERT INTO D024_Immediate_Communication (Sender, SenderDate, Receiver, Message, ReadDate) VALUES (@p0, @p1, @p2, @p3, @p4)", sender, sent, receiver, sender & "→" & receiver, read)
    End Sub

    ''' <summary>The globals as the start sets them, on emptied tables.</summary>
    Friend Sub Connect(ByVal user As String)
        Execute("DELETE FROM D024_Immediate_Communication")
        Execute("DELETE FROM D043_Personnel_Main")
        PwsSourceString = Connection
        UserName = user
        MAIN1()
    End Sub
End Module

''' <summary>
''' Answers each message box that the code under test opens, in order (No once the answers run
''' out), and keeps its text. Create it on the thread that raises the boxes.
''' </summary>
Friend Class Dialogs
    Implements IDisposable
    Friend ReadOnly Texts As New List(Of String)
    Private ReadOnly Answers As Queue(Of DialogResult)
    Private WithEvents Clock As New Timer With {.Interval = 50}

    Friend Sub New(ByVal ParamArray answers As DialogResult())
        Me.Answers = New Queue(Of DialogResult)(answers)
        Clock.Start()
    End Sub

    Private Sub Clock_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Clock.Tick
        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.DialogResult = DialogResult.None).ToList()
            Texts.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
            box.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.No)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clock.Dispose()
    End Sub
End Class
