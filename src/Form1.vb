''' <summary>
''' A Windows Forms client for a multi-trial group experiment. On load it builds the controls and
''' grids, reads host and port from IPPort.txt, opens a TCP connection and starts a background
''' thread that reads tab-separated text lines from the server. Handling_Command dispatches each
''' received line: it enables or disables buttons, fills the own-progress grid and the group ranking
''' grid, and appends chat text, passing every control update to the UI thread through Invoke.
''' Button handlers on the UI thread send ENTRY, STEP and MSG lines through ClWriter and record each
''' one in SysLog. TrialCounter is shared by both threads: the reader advances it after each PRGRSS,
''' and the UI uses it to index StepData and tag messages. Closing the form sets ClEnding, closes
''' the socket so the reader stops, and writes the collected log to a timestamped file.
''' </summary>
Public Class Form1

    'Client version.1.0.0

    Const NoTrial As Integer = 10  '試行数
    ''' <summary>
    ''' Sets numClass's maximum; the value 0 stays selectable and means "no class chosen" in
    ''' btnEntry_Click.
    ''' </summary>
    Const NoClass As Integer = 5  'クラス数
    ''' <summary>
    ''' Sets the column count of DataGridView2 and where ALLDATA switches from ranks to accumulated
    ''' progress; group letters A to E are fixed in Initialize_Form, so this must stay 5.
    ''' </summary>
    Const NoGroup As Integer = 5   'グループ数
    ''' <summary>
    ''' Upper bound of numStep; the lower bound is fixed at 1.
    ''' </summary>
    Const NoStep As Integer = 5     '入力ステップ数
    ''' <summary>
    ''' Used only to split incoming lines; outgoing lines are built with vbTab directly, which is
    ''' the same character.
    ''' </summary>
    Const Splitter As String = vbTab
    ''' <summary>
    ''' Indexed by TrialCounter when PRGRSS arrives: True re-enables btnStep at once, False keeps it
    ''' off until a later command such as CHTEND enables it. It needs one entry per trial (NoTrial).
    ''' </summary>
    Dim PauseTime() As Boolean = {True, True, False, True, True, False, True, True, True, False} '各試行後の一時ストップのタイミング


    ''' <summary>
    ''' Zero-based index of the trial in progress; only the PRGRSS case increments it, on the reader
    ''' thread.
    ''' </summary>
    Dim TrialCounter As Integer  '現在の試行回数
    ''' <summary>
    ''' Columns are trial indices 0 to NoTrial-1. Row 0 is written by btnStep_Click and row 1 by
    ''' Set_ProgressTable, so an eleventh PRGRSS would index past the array.
    ''' </summary>
    Dim StepData(1, NoTrial - 1) As Integer ' 0->入力ステップ、1->進度
    ''' <summary>
    ''' Set from numClass on Entry and repeated as a field in every STEP and MSG line sent
    ''' afterwards.
    ''' </summary>
    Dim ClassNO As String
    Dim GroupName As String

    '交信関連 変数　定数

    Dim ClSocket As System.Net.Sockets.Socket
    ''' <summary>
    ''' Stream, reader and writer all wrap the one socket. Only ClThread reads and only the UI
    ''' button handlers write.
    ''' </summary>
    Dim ClStream As System.Net.Sockets.NetworkStream
    Dim ClReader As System.IO.StreamReader
    Dim ClWriter As System.IO.StreamWriter
    Dim ClThread As System.Threading.Thread
    ''' <summary>
    ''' Set before the socket is closed, so the exception thrown in the blocked ReadLine is treated
    ''' as a normal shutdown.
    ''' </summary>
    Dim ClEnding As Boolean  'ClEndSessionによる切断中


    'LogFile関係
    Dim SysLog As ArrayList = New ArrayList  'システムLogデータをためる


    ''' <summary>
    ''' The form is initialised before connecting, so the grids and buttons already exist when the
    ''' reader thread starts invoking on them.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Initialize_Form()
        Connect_Server()

    End Sub

    ''' <summary>
    ''' Runs on every close, including after a failed connection, so a log file is written even when
    ''' nothing was sent.
    ''' </summary>
    Private Sub Form1_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ClEndSession()
        Output_Syslog()

    End Sub

    '========集約関数===========

    Delegate Function MsgDelegate(ByVal owner As IWin32Window, ByVal s As String, ByVal cptn As String, _
                             ByVal btn As MessageBoxButtons, ByVal icn As MessageBoxIcon) As Object
    ''' <summary>
    ''' These delegates let the reader thread hand calls to Me.Invoke, which runs them on the UI
    ''' thread and waits for them. A MessageBox shown this way therefore holds the reader until the
    ''' user dismisses it, and no further commands are processed meanwhile.
    ''' </summary>
    Delegate Sub CloseDelegate()
    Delegate Sub RTBDelegate(ByVal s As String)
    Delegate Sub btnDelegate(ByVal btnObj As Button, ByVal OnOff As Boolean)
    Delegate Sub iDGVDelegate(ByVal iRow As Integer, ByVal jColumn As Integer, ByVal dgv As DataGridView, ByVal i As Integer)
    Delegate Sub DGVMethodDelegate(ByVal sizemode As DataGridViewRowHeadersWidthSizeMode)
    Delegate Sub DGVHeaderDelegate(ByVal iRow As Integer, ByVal dgv As DataGridView, ByVal s As String)

    Sub Set_RTB(ByVal s As String)
        RichTextBox1.AppendText(s + ControlChars.NewLine)
    End Sub

    Sub Set_Btn(ByVal btn As Button, ByVal OnOff As Boolean)
        btn.Enabled = OnOff
    End Sub

    ''' <summary>
    ''' DataGridView.Item takes the column first, so the row and column arguments are swapped here.
    ''' </summary>
    Sub Set_iDGV(ByVal iRow As Integer, ByVal jColumn As Integer, ByVal dgv As DataGridView, ByVal i As Integer)
        dgv.Item(jColumn, iRow).Value = i
    End Sub

    Sub Set_DGVheader(ByVal iRow As Integer, ByVal dgv As DataGridView, ByVal s As String)
        dgv.Rows.Item(iRow).HeaderCell.Value = s
    End Sub


    '========メイン関数==========
    Private Sub Connect_Server()
        'サーバーへの接続を確立する

        Dim t_ClPortNo As Integer
        Dim t_ClHostNm As String = ""
        Dim t_ClHostAd As System.Net.IPAddress = Nothing
        Dim t_ClEndPt As System.Net.EndPoint
        Dim i As Integer


        '接続情報をファイルより獲得

        Get_IPPort(t_ClHostNm, t_ClPortNo)
        ' A port of 0 means Get_IPPort found no PortNo line, could not read the file or found a
        ' PortNo value that is not a number, and End terminates the process at once.
        If (t_ClPortNo = 0) Then
            'エラー処理　設定ファイルに対するエラー処理を行う。
            End
        End If

        'サーバーとの接続を確立する

        Try
            ' IPv4 TCP socket, so only an IPv4 address from the lookup below can be used.
            ClSocket = New System.Net.Sockets.Socket( _
            System.Net.Sockets.AddressFamily.InterNetwork, _
            System.Net.Sockets.SocketType.Stream, _
            System.Net.Sockets.ProtocolType.Tcp)
            Dim ClHostEntry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(t_ClHostNm)

            ' Takes the first IPv4 address. If there is none, t_ClHostAd stays Nothing, and
            ' constructing the IPEndPoint throws, which the Catch below handles.
            For i = 0 To ClHostEntry.AddressList.Length - 1
                If (ClHostEntry.AddressList(i).AddressFamily = Net.Sockets.AddressFamily.InterNetwork) Then
                    t_ClHostAd = ClHostEntry.AddressList(i)
                    Exit For
                End If
            Next

            'サーバーに送るためのEndPointを作成する

            t_ClEndPt = New System.Net.IPEndPoint(t_ClHostAd, t_ClPortNo)
            'サーバーに接続する

            ClSocket.Connect(t_ClEndPt)

            'NetworkStreamを作成する

            ClStream = New System.Net.Sockets.NetworkStream(ClSocket)


            '文字コードを指定してStreamReader, StreamWriterを作成する

            ClReader = New System.IO.StreamReader(ClStream, System.Text.Encoding.UTF8)
            ClWriter = New System.IO.StreamWriter(ClStream, System.Text.Encoding.UTF8)

            '常にストリームの終端に達したことを検出するようにする

            ClWriter.NewLine = ControlChars.CrLf
            '自動的にフラッシュするようにする

            ClWriter.AutoFlush = True

            'ClSessionThread命令による応答スレッドの開始

            ClThread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf ClSessionThread))
            ' As a background thread it does not keep the process alive after the form closes.
            ClThread.IsBackground = True
            ClThread.Start()

        Catch ex As Exception
            'エラーメッセージを出力して終了

            MessageBox.Show(ex.Message, "サーバー接続エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' Closing here goes through Form1_FormClosed, which calls ClEndSession and writes the
            ' log.
            Me.Close()
        End Try

        'システムがクローズするまで、ClThreadは生きている
    End Sub

    ''' <summary>
    ''' Runs on ClThread until the server closes the connection (ReadLine returns Nothing) or
    ''' Handling_Command returns True for EXEND. Any exception in a handler lands in the Catch
    ''' below.
    ''' </summary>
    Sub ClSessionThread()
        'クライアントとサーバーのセッションは、このスレッド内で行う。

        Dim s As String
        Dim bCload As Boolean

        Try
            Do

                ' Blocks until a full line arrives. The line ending is removed, so
                ' Handling_Command sees only the fields.
                s = ClReader.ReadLine()

                If (IsNothing(s)) Then
                    '通信相手が接続を閉じた

                    Exit Do
                End If


                'Commandからの処理がtrue?この変数がTrueの時は、Commandは通信を切断するときのCommandである
                bCload = Handling_Command(s)

                If (bCload = True) Then
                    Exit Do

                End If

            Loop Until (False)

            ClSocket.Close()
            Exit Sub

        Catch ex As Exception
            ' A socket closed by ClEndSession ends the session quietly: the form is closing.
            If (ClEnding) Then Exit Sub
            ' Shows the error and then closes the form, both on the UI thread; the close then runs
            ' ClEndSession as usual.
            Me.Invoke(New MsgDelegate(AddressOf MessageBox.Show), Me, "通信システムエラー" + ex.Message, "System Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ClSocket.Close()
            Me.Invoke(New CloseDelegate(AddressOf Me.Close))
            Exit Sub

        End Try


    End Sub

    ''' <summary>
    ''' Builds t, clno, a dash, a 14-digit timestamp (year, month, day, hour, minute, second) and
    ''' ".csv"; for example "SysLog", 99 gives "SysLog99-" followed by those digits. The path is
    ''' relative to the working directory.
    ''' </summary>
    Private Function Gen_FileName(ByVal t As String, ByVal clno As Integer) As String
        'logファイルの生成
        '第一引数のtは、logファイルの識別で使用する文字列

        Dim dt As DateTime = System.DateTime.Now
        Dim s As String

        s = t + CStr(clno) + "-" + String.Format("{0:0000}{1:00}{2:00}{3:00}{4:00}{5:00}", _
                                         dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second) + ".csv"

        Return s


    End Function

    Private Sub Output_Syslog()

        'Sysログファイルの作成
        Dim filestream As System.IO.FileStream
        Dim FileNo As String
        Dim sw As System.IO.StreamWriter
        Dim i As Integer

        FileNo = Gen_FileName("SysLog", 99)

        ' FileMode.Create overwrites a file with the same name, which happens if two logs are
        ' written within the same second.
        filestream = New System.IO.FileStream(FileNo, System.IO.FileMode.Create)

        'StreamWriterを作成する
        sw = New System.IO.StreamWriter(filestream, System.Text.Encoding.GetEncoding("shift_jis"))

        ' Each entry becomes one line, already prefixed with its time by Log_SystemData.
        For i = 0 To SysLog.Count - 1
            sw.WriteLine(SysLog(i).ToString)
        Next

        sw.Close()



    End Sub

    '=========受信データ処理に関する関数//==============

    Private Function Handling_Command(ByVal Buffer As String) As Boolean
        'サーバーからの命令を処理する
        '戻り値は、システムを閉じるべきか否か、その判定に用いる

        Dim cmd() As String
        Dim bCload As Boolean = False


        ' Splits on each tab and keeps empty fields, so field positions stay fixed.
        cmd = Buffer.Split(Splitter)

        ' cmd(0) is the command word. An unknown word only shows an error, and the session
        ' continues.
        Select Case cmd(0)

            ' Re-enables Entry, because btnEntry_Click disabled it after sending.
            Case "EERR"
                'EERR ->　Entry Error
                'エントリーのデータが誤りの時に、再入力させるために使用
                Me.Invoke(New btnDelegate(AddressOf Set_Btn), btnEntry, True)
                Me.Invoke(New MsgDelegate(AddressOf MessageBox.Show), Me, "エントリー情報に誤りがあります。再入力してください。", "Entry Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Exit Select

            ' The class and group fields in this line are not read; only the Step button is
            ' enabled.
            Case "EXSTART" 'Start of experiment
                'EXSTART	クラス番号	グループ名
                Me.Invoke(New btnDelegate(AddressOf Set_Btn), btnStep, True)
                Me.Invoke(New MsgDelegate(AddressOf MessageBox.Show), Me, "ただ今から実験を開始します。ステップ数を選択し，ステップ入力ボタンを押してください。", "実験開始", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Case "EXEND" 'End of experiment

                Me.Invoke(New btnDelegate(AddressOf Set_Btn), btnStep, False)
                Me.Invoke(New MsgDelegate(AddressOf MessageBox.Show), Me, "これで実験を終了します。お疲れ様でした。", "実験終了", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Returning True makes ClSessionThread leave its loop and close the socket.
                bCload = True

            ' cmd(1) is this group's progress for the current trial. The message shows the trial
            ' as 1-based, so index 0 is reported as "第1回".
            Case "PRGRSS" 'Progress Table
                'サーバーからの返信内容を進度表にいれる
                Set_ProgressTable(cmd(1))

                Me.Invoke(New MsgDelegate(AddressOf MessageBox.Show), Me, "第" + CStr(TrialCounter + 1) + "回の進度は" + _
                          CStr(StepData(1, TrialCounter)) + "でした。", "進度受信確認", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Looks up PauseTime before the increment. For example, after index 2,
                ' PauseTime(2) is False, so the Step button stays off.
                Me.Invoke(New btnDelegate(AddressOf Set_Btn), btnStep, PauseTime(TrialCounter))

                '実験の一時ストップを実施

                TrialCounter = TrialCounter + 1

            ' This arrives after the increment in PRGRSS, so TrialCounter already equals the
            ' number of finished trials and is shown unchanged; after the third PRGRSS it reads 3.
            Case "ALLDATA"
                'All data about the progress of other groups is coming


                Set_GradeTable(cmd)

                Me.Invoke(New MsgDelegate(AddressOf MessageBox.Show), Me, "第" + CStr(TrialCounter) + "回の各グループの順位が出ました。成績一覧表で確認してください。", "順位受信確認", MessageBoxButtons.OK, MessageBoxIcon.Information)


            ' Chat and step input are mutually exclusive: sending messages is on while the Step
            ' button is off.
            Case "CHTSTART" ' Chatによる話し合いの開始

                Me.Invoke(New btnDelegate(AddressOf Set_Btn), btnMessage, True)
                Me.Invoke(New btnDelegate(AddressOf Set_Btn), btnStep, False)
                Me.Invoke(New MsgDelegate(AddressOf MessageBox.Show), Me, "話し合いの時間になりました。メッセージ入力欄にメッセージを入力し，メッセージ送信ボタンを押すとメッセージを送ることができます。", "話し合い開始", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.Invoke(New RTBDelegate(AddressOf Set_RTB), "―――――話し合い開始―――――")

            ' Restores step input and stops chat, reversing CHTSTART.
            Case "CHTEND" ' End of Chatting
                Me.Invoke(New btnDelegate(AddressOf Set_Btn), btnStep, True)

                Me.Invoke(New btnDelegate(AddressOf Set_Btn), btnMessage, False)
                Me.Invoke(New MsgDelegate(AddressOf MessageBox.Show), Me, "話し合いの時間が終わりました。", "話し合い終了", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.Invoke(New RTBDelegate(AddressOf Set_RTB), "―――――話し合い終了―――――")

            Case "MSG"
                'other group's message is comming

                Output_Message(cmd)


            Case Else

                Me.Invoke(New MsgDelegate(AddressOf MessageBox.Show), Me, "不正なコマンドを受信しました" + cmd(0), "システムエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)


        End Select

        ' False for every command except EXEND.
        Return bCload

    End Function

    ''' <summary>
    ''' Joins fields 4 onward without a separator, so a body split by tabs loses them: "MSG 2 3 B
    ''' hello there" shows "3-B&gt;hellothere". Field 1, the trial, is not shown. A line with fewer
    ''' than four fields throws IndexOutOfRange, which ClSessionThread handles by closing the form.
    ''' </summary>
    Private Sub Output_Message(ByRef cmd() As String)
        'MSG	試行回数	クラス番号	グループ番号	メッセージ
        'MSGコード 番号4以降が連結すべきメッセージ

        Dim i As Integer
        Dim msg As String = ""


        For i = 4 To cmd.GetUpperBound(0)
            msg += cmd(i)
        Next

        Me.Invoke(New RTBDelegate(AddressOf Set_RTB), cmd(2) + "-" + cmd(3) + ">" + msg)


    End Sub

    ''' <summary>
    ''' Parses the progress into row 1 of StepData. A non-numeric value throws here, so no grid cell
    ''' changes and ClSessionThread's Catch closes the form.
    ''' </summary>
    Private Sub Set_ProgressTable(ByVal Prg As String)
        Dim AccumStep As Integer

        StepData(1, TrialCounter) = Integer.Parse(Prg)


        'AccumStepは累積ステップ用の変数 現在の試行までの累積を求める
        AccumStep = 0
        ' Sums progress over trials 0 to TrialCounter; progress of 3, 2 and 4 gives 9 in column 2.
        For i As Integer = 0 To TrialCounter
            AccumStep += StepData(1, i)
        Next

        ' Row 0 shows the step that btnStep_Click stored for this trial, next to the server's
        ' progress.
        Me.Invoke(New iDGVDelegate(AddressOf Set_iDGV), 0, TrialCounter, DataGridView1, StepData(0, TrialCounter))
        Me.Invoke(New iDGVDelegate(AddressOf Set_iDGV), 1, TrialCounter, DataGridView1, StepData(1, TrialCounter))
        Me.Invoke(New iDGVDelegate(AddressOf Set_iDGV), 2, TrialCounter, DataGridView1, AccumStep)

    End Sub

    ''' <summary>
    ''' cmd(1) to cmd(5) are the ranks of groups A to E and cmd(6) to cmd(10) their accumulated
    ''' progress. This needs 2*NoGroup+1 fields, or the Integer.Parse calls throw.
    ''' </summary>
    Private Sub Set_GradeTable(ByVal cmd() As String)
        'ALLDATA	順位A..E	累積進度A..E
        'サーバーからの返信内容を成績一覧表にいれる

        For i As Integer = 0 To NoGroup - 1
            Me.Invoke(New iDGVDelegate(AddressOf Set_iDGV), 0, i, DataGridView2, Integer.Parse(cmd(i + 1)))
            Me.Invoke(New iDGVDelegate(AddressOf Set_iDGV), 1, i, DataGridView2, Integer.Parse(cmd(i + 1 + NoGroup)))
        Next

        ' Row 1 is given its title only now; until the first ALLDATA its header is blank padding.
        Me.Invoke(New DGVHeaderDelegate(AddressOf Set_DGVheader), 1, DataGridView2, "累積進度")
        Me.Invoke(New DGVMethodDelegate(AddressOf DataGridView2.AutoResizeRowHeadersWidth), DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)

    End Sub


    '==========ユーティリティープロシージャー群========
    Private Sub ClEndSession()

        ' Does nothing if the connection was never created. The flag is set before Close so the
        ' reader thread's exception is not reported as an error.
        If (IsNothing(ClSocket) = False) Then
            ClEnding = True
            ClSocket.Close()
        End If

        Exit Sub
    End Sub

    ''' <summary>
    ''' Reads key=value lines with exact, case-sensitive keys "IPAddress" and "PortNo"; lines with
    ''' no "=" or several are skipped. Both outputs are reset first, so a missing key leaves "" or
    ''' 0, and any error shown here leaves the port at 0, which makes Connect_Server end the
    ''' program.
    ''' </summary>
    Private Sub Get_IPPort(ByRef tIPaddr As String, ByRef tPortNo As Integer)
        'ファイルからポートをGetする
        '戻り値として、ポートnoをREf型変数に書き込む

        Dim sr As System.IO.StreamReader
        Dim infilenm As String = "IPPort.txt"

        Dim rline As String
        Dim strbuf() As String
        Dim GetCount As Integer = 0

        sr = Nothing

        tIPaddr = ""
        tPortNo = 0

        Try
            sr = New System.IO.StreamReader(infilenm)
            rline = sr.ReadLine

            ' Stops after two recognised lines. A key is counted each time it appears, so two
            ' IPAddress lines end the search with the port still 0.
            Do Until rline Is Nothing Or GetCount >= 2
                strbuf = rline.Split("="c)

                If (strbuf.Length = 2) Then

                    If (String.Compare(strbuf(0), "IPAddress") = 0) Then
                        tIPaddr = strbuf(1)
                        GetCount += 1

                    ElseIf (String.Compare(strbuf(0), "PortNo") = 0) Then
                        ' "PortNo=5000" yields 5000. A non-numeric or out-of-range value is caught
                        ' below as an invalid port number.
                        tPortNo = Integer.Parse(strbuf(1))
                        GetCount += 1

                    Else
                        '不正なデータ
                    End If

                End If

                rline = sr.ReadLine

            Loop

        Catch ex As System.IO.FileNotFoundException
            System.Windows.Forms.MessageBox.Show("ファイルが見つかりません" _
                , "ファイルエラー" _
                , System.Windows.Forms.MessageBoxButtons.OK _
                , System.Windows.Forms.MessageBoxIcon.Error)

        Catch ex As System.UnauthorizedAccessException
            System.Windows.Forms.MessageBox.Show("ファイルのアクセス権がありません" _
                , "ファイルエラー" _
                , System.Windows.Forms.MessageBoxButtons.OK _
                , System.Windows.Forms.MessageBoxIcon.Error)

        Catch ex As System.Exception When TypeOf ex Is System.FormatException OrElse TypeOf ex Is System.OverflowException
            System.Windows.Forms.MessageBox.Show("ポート番号が不正です" _
                , "ファイルエラー" _
                , System.Windows.Forms.MessageBoxButtons.OK _
                , System.Windows.Forms.MessageBoxIcon.Error)

        Catch ex As System.IO.IOException
            System.Windows.Forms.MessageBox.Show(ex.Message _
                , "エラー" _
                , System.Windows.Forms.MessageBoxButtons.OK _
                , System.Windows.Forms.MessageBoxIcon.Error)

        Finally
            ' Closes the file however the Try ends.
            If (sr IsNot Nothing) Then
                sr.Close()
            End If
        End Try


    End Sub


    '==========フォームコントロール用関数群==========
    Private Sub Initialize_Form()
        'フォームの初期化

        Dim i As Integer

        'クラス番号と入力ステップについては、フォームの動作に依存しない。
        'なので、ユーザーコントロールのプロパティを変更することで対応できる。
        numClass.Maximum = NoClass
        ' 0 is the "nothing selected" value that btnEntry_Click rejects.
        numClass.Minimum = 0
        numClass.Value = 0
        ' ReadOnly stops typed text, so values come only from the arrow buttons.
        numClass.ReadOnly = True


        'グループ名については、フォームの動作によるため、Formコントロールで対応する

        For i = Asc("A") To Asc("E")
            domGroup.Items.Add(Chr(i))
        Next
        domGroup.ReadOnly = True

        numStep.Maximum = NoStep
        numStep.Minimum = 1
        numStep.Value = 1
        numStep.ReadOnly = True


        '初期化の手順は、クラスごとに異なるので、
        'フォーム上ではすべて行わない。
        'Clientをどのようにフォーム上で表現するかによって

        DataGridView1.ColumnCount = NoTrial
        DataGridView1.RowCount = 3
        DataGridView1.AutoSize = True

        For i = 1 To NoTrial
            DataGridView1.Columns(i - 1).HeaderText = "第" + CStr(i) + "回"
            DataGridView1.AutoResizeColumn(i - 1)
        Next

        DataGridView1.Rows(0).HeaderCell.Value = "入力ステップ"
        DataGridView1.Rows(1).HeaderCell.Value = "進度"
        DataGridView1.Rows(2).HeaderCell.Value = "累積進度"
        DataGridView1.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)

        DataGridView2.ColumnCount = NoGroup
        DataGridView2.RowCount = 2

        ' Maps "A" to "E" to columns 0 to 4, the same order Set_GradeTable uses for ALLDATA.
        For i = Asc("A") To Asc("E")
            DataGridView2.Columns(i - Asc("A")).HeaderText = "グループ" + CStr(Chr(i))
            DataGridView2.AutoResizeColumn(i - Asc("A"))
        Next

        DataGridView2.Rows(0).HeaderCell.Value = "順位"
        DataGridView2.Rows(1).HeaderCell.Value = "　　　　"
        DataGridView2.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)

        ' Only Entry starts enabled; steps wait for EXSTART and messages wait for CHTSTART.
        btnEntry.Enabled = True
        btnStep.Enabled = False
        btnMessage.Enabled = False

        TrialCounter = 0

    End Sub

    Private Sub btnEntry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEntry.Click

        ' Class 0 is the initial value, so leaving the control untouched is rejected below.
        ClassNO = CStr(numClass.Value)

        ' Converting a missing selection gives an empty string, which the check below catches.
        GroupName = CStr(domGroup.SelectedItem)

        If (ClassNO = "0") Then

            btnEntry.Enabled = True
            MessageBox.Show(Me, "クラス番号を選択してください。", "クラス番号エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)

        ElseIf (GroupName = "") Then

            btnEntry.Enabled = True
            MessageBox.Show("グループ名を選択してください。", "グループ名エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else

            Try
                ' If the connection failed, ClWriter is Nothing, and the resulting exception is
                ' shown by the Catch below.
                ClWriter.WriteLine("ENTRY" + vbTab + ClassNO + vbTab + GroupName)
                Log_SystemData("Send>ENTRY" + vbTab + ClassNO + vbTab + GroupName)
                ' Stays disabled unless the server answers EERR.
                btnEntry.Enabled = False

            Catch ex As Exception
                MessageBox.Show("システムエラー" + ex.Message, "Entry System Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try
        End If

    End Sub

    Private Sub btnStep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStep.Click
        'ステップ入力を行うためのボタン

        Dim stepno As String = CStr(numStep.Value)

        ' numStep always holds a value from 1 to NoStep, so its text is never empty.
        If (stepno = "") Then

            btnStep.Enabled = True
            MessageBox.Show(Me, "ステップを選択してください。", "ステップ入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else

            Try
                ' This records the choice at the current trial index before it is sent, because
                ' PRGRSS for the same trial can arrive at once and Set_ProgressTable reads it back
                ' into row 0.
                StepData(0, TrialCounter) = Integer.Parse(stepno)
                ClWriter.WriteLine("STEP" + vbTab + ClassNO + vbTab + GroupName + vbTab + stepno)
                Log_SystemData("Send>STEP" + vbTab + ClassNO + vbTab + GroupName + vbTab + stepno)
                ' Re-enabled only by the server, through PRGRSS (depending on PauseTime), EXSTART
                ' or CHTEND, so the user sends one step per trial.
                btnStep.Enabled = False

            Catch ex As Exception
                MessageBox.Show(Me, "システムエラー" + ex.Message, "Step Input System Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try

        End If

    End Sub

    Private Sub btnMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMessage.Click
        'メッセージ送信を行うボタンのスレッド

        Dim msgbody As String = TextBox1.Text

        ' An empty text box is rejected, and nothing is sent.
        If (msgbody = "") Then
            btnMessage.Enabled = True

            MessageBox.Show(Me, "メッセージを入力してください。", "メッセージ入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else

            Try

                'TrialCounterはメッセージコマンドのなかに含めることとする。
                '誰のメッセージか区別するため
                ClWriter.WriteLine("MSG" + vbTab + CStr(TrialCounter) + vbTab + ClassNO + vbTab + GroupName + vbTab + msgbody)
                Log_SystemData("Send>MSG" + vbTab + CStr(TrialCounter) + vbTab + ClassNO + vbTab + GroupName + vbTab + msgbody)
                ' The text is cleared only after a successful write, so a failed send keeps the
                ' message for another try.
                TextBox1.Text = ""

            Catch ex As Exception

                MessageBox.Show(Me, "システムエラー" + ex.Message, "Send Message System Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Prefixes each entry with the time and two spaces, e.g. "09:05:07  Send&gt;STEP...". The lock
    ''' guards SysLog because entries can come from more than one thread.
    ''' </summary>
    Sub Log_SystemData(ByVal s As String)

        Dim dt As DateTime = System.DateTime.Now


        SyncLock SysLog.SyncRoot
            SysLog.Add(String.Format("{0:00}:{1:00}:{2:00} ", dt.Hour, dt.Minute, dt.Second) + " " + s)
        End SyncLock

    End Sub

End Class
