''' <summary>
''' Tests one Form1 at a time through a Harness that plays its server on a loopback socket: each
''' test sets controls or clicks buttons on the UI thread, reads the tab-separated lines the form
''' sends, and answers with lines of its own. The harness closes every message box and keeps its
''' caption, so a test waits for a caption with Dialog before it reads form state. Every test but
''' the no-server one relies on the Harness constructor having waited for the connection and for the
''' form to be shown, and tests that step or chat call Enter first so that the form has had EXSTART.
''' </summary>
Public Class Form1Tests

    ''' <summary>
    ''' Separates the fields of every protocol line, both sent and received.
    ''' </summary>
    Private ReadOnly T As String = vbTab

    <Fact>
    Public Sub Start_ConnectsWithOnlyEntryEnabled()
        Using h As New Harness
            Dim f As Form1 = h.Form
            Assert.Equal(New Boolean() {True, False, False},
                         h.Ui(Function() New Boolean() {f.btnEntry.Enabled, f.btnStep.Enabled, f.btnMessage.Enabled}))
            ' A PortNo that is not a number is a file error, and leaves the port at 0, so that the start ends.
            File.WriteAllText("IPPort.txt", "IPAddress=localhost" + vbCrLf + "PortNo=5000O" + vbCrLf)
            ' args(1) starts at -1, so reading 0 afterwards shows the method wrote the port back;
            ' Invoke copies ByRef results back into this array.
            Dim args As Object() = {"", -1}
            h.Run(Sub() GetType(Form1).GetMethod("Get_IPPort", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, args))
            Assert.Contains("ファイルエラー", h.Captions)
            Assert.Equal(0, args(1))
        End Using
    End Sub

    <Fact>
    Public Sub Start_WithNoServer_ShowsErrorAndCloses()
        Using h As New Harness(listen:=False)
            ' The harness stopped its listener, so the connection fails and the form must close
            ' itself within ten seconds.
            Assert.True(h.UiThread.Join(10000), "the window stayed open")
            Assert.Contains("サーバー接続エラー", h.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub Entry_ChecksClassAndGroup_AndAnswersEerrAndExstart()
        Using h As New Harness
            Dim f As Form1 = h.Form
            ' With neither class nor group chosen, the class error is expected first; the group
            ' error comes only once a class is set.
            h.Click(f.btnEntry)
            h.Dialog("クラス番号エラー")
            h.Run(Sub() f.numClass.Value = 2)
            h.Click(f.btnEntry)
            h.Dialog("グループ名エラー")
            h.Run(Sub() f.domGroup.SelectedIndex = 1)
            h.Click(f.btnEntry)
            Assert.Equal("ENTRY" + T + "2" + T + "B", h.Receive())
            ' Entry stays disabled until the server answers, and EERR enables it again.
            Assert.False(h.Ui(Function() f.btnEntry.Enabled))

            h.Send("EERR")
            h.Dialog("Entry Error")
            Assert.True(h.Ui(Function() f.btnEntry.Enabled))

            h.Send("EXSTART" + T + "2" + T + "B")
            h.Dialog("実験開始")
            ' Until is used because Step may be enabled only after the dialog has closed.
            h.Until(Function() h.Ui(Function() f.btnStep.Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub Step_FillsProgressTable_AndPausesAfterTrial3()
        Using h As New Harness
            Dim f As Form1 = h.Form
            h.Enter()
            For trial As Integer = 1 To 3
                ' Steps 2, 3 and 4 are sent and get progress 1, 2 and 3, so cumulative progress
                ' runs 1, 3, 6.
                Dim stepno As Integer = trial + 1
                h.Run(Sub() f.numStep.Value = stepno)
                h.Click(f.btnStep)
                Assert.Equal("STEP" + T + "1" + T + "A" + T + CStr(stepno), h.Receive())
                h.Send("PRGRSS" + T + CStr(trial))
                h.Dialog("進度受信確認")
                ' After the third trial Step is not awaited, since the form is expected to pause
                ' and keep it disabled.
                If trial < 3 Then h.Until(Function() h.Ui(Function() f.btnStep.Enabled))
            Next
            ' ALLDATA follows PRGRSS, so once its dialog is shown, PRGRSS has set ステップ入力.
            h.Send("ALLDATA" + T + "1" + T + "1" + T + "1" + T + "1" + T + "1" + T + "6" + T + "0" + T + "0" + T + "0" + T + "0")
            h.Dialog("順位受信確認")
            Assert.False(h.Ui(Function() f.btnStep.Enabled))
            ' Read column by column: column 0 is step 2, progress 1, cumulative 1; column 2 is
            ' step 4, progress 3, cumulative 6.
            Assert.Equal(New Object() {2, 1, 1, 3, 2, 3, 4, 3, 6},
                         h.Ui(Function() (From c In {0, 1, 2} From r In {0, 1, 2} Select f.DataGridView1.Item(c, r).Value).ToArray()))
        End Using
    End Sub

    <Fact>
    Public Sub GradeTable_FillsRanksAndCumulativeProgress()
        Using h As New Harness
            Dim f As Form1 = h.Form
            ' The first five numbers are ranks and fill row 0; the last five are cumulative
            ' progress and fill row 1, one column per group.
            h.Send("ALLDATA" + T + "2" + T + "1" + T + "3" + T + "3" + T + "5" + T + "4" + T + "9" + T + "1" + T + "1" + T + "0")
            h.Dialog("順位受信確認")
            Assert.Equal(New Object() {2, 1, 3, 3, 5, 4, 9, 1, 1, 0},
                         h.Ui(Function() (From r In {0, 1} From c In {0, 1, 2, 3, 4} Select f.DataGridView2.Item(c, r).Value).ToArray()))
            Assert.Equal("累積進度", h.Ui(Function() f.DataGridView2.Rows(1).HeaderCell.Value))
        End Using
    End Sub

    <Fact>
    Public Sub Discussion_SendsAndShowsMessages_BetweenChtstartAndChtend()
        Using h As New Harness
            Dim f As Form1 = h.Form
            h.Enter()
            h.Send("CHTSTART")
            h.Dialog("話し合い開始")
            h.Until(Function() h.Ui(Function() f.RichTextBox1.Text.Contains("話し合い開始")))
            ' During discussion, Message is enabled and Step is disabled; CHTEND is expected to
            ' reverse both.
            Assert.Equal(New Boolean() {True, False}, h.Ui(Function() New Boolean() {f.btnMessage.Enabled, f.btnStep.Enabled}))

            h.Click(f.btnMessage)
            ' An empty message is refused with a dialog, and nothing is sent.
            h.Dialog("メッセージ入力エラー")
            h.Run(Sub() f.TextBox1.Text = "hello")
            h.Click(f.btnMessage)
            Assert.Equal("MSG" + T + "0" + T + "1" + T + "A" + T + "hello", h.Receive())
            ' The text box is cleared once the message has been sent.
            Assert.Equal("", h.Ui(Function() f.TextBox1.Text))

            h.Send("MSG" + T + "0" + T + "1" + T + "B" + T + "hi")
            ' A received message is shown as class-group>text, here 1-B>hi.
            h.Until(Function() h.Ui(Function() f.RichTextBox1.Text.Contains("1-B>hi")))

            h.Send("CHTEND")
            h.Dialog("話し合い終了")
            h.Until(Function() h.Ui(Function() f.RichTextBox1.Text.Contains("話し合い終了")))
            Assert.Equal(New Boolean() {False, True}, h.Ui(Function() New Boolean() {f.btnMessage.Enabled, f.btnStep.Enabled}))
        End Using
    End Sub

    <Fact>
    Public Sub End_DisablesStepAndClosesSocket()
        Using h As New Harness
            Dim f As Form1 = h.Form
            h.Enter()
            h.Send("EXEND")
            h.Dialog("実験終了")
            ' ReadLine gives Nothing at end of stream, which shows the form closed its socket
            ' after EXEND.
            Assert.Null(h.Receive())
            Assert.False(h.Ui(Function() f.btnStep.Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub UnknownCommand_ShowsErrorAndSessionGoesOn()
        Using h As New Harness
            ' An unknown command shows an error, and the CHTSTART that follows must still be
            ' handled.
            h.Send("HELLO")
            h.Dialog("システムエラー")
            h.Send("CHTSTART")
            h.Dialog("話し合い開始")
        End Using
    End Sub

    <Fact>
    Public Sub Close_WritesSystemLog()
        ' Old logs are removed first so that Assert.Single sees only the log this run writes.
        For Each old As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "SysLog99-*.csv")
            File.Delete(old)
        Next
        Using h As New Harness
            h.Enter()
        End Using
        Dim logs() As String = Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "SysLog99-*.csv")
        Assert.Single(logs)
        ' The log is read as shift_jis and must hold the ENTRY line the form sent.
        Assert.Contains("Send>ENTRY" + T + "1" + T + "A", File.ReadAllText(logs(0), System.Text.Encoding.GetEncoding("shift_jis")))
    End Sub

End Class
