'A stand-in for the experiment server, which is not part of this repository: it lets the client be
'started and played. Usage: mono ExperimentServer.exe <PortNo> <discussion seconds>
'Each group's progress in a trial is the step it sent (the stand-in's own rule).
Module ExperimentServer

    Const NoTrial As Integer = 10
    ReadOnly ChatAfter() As Integer = {3, 6}  'trials after which the client's PauseTime is False

    Class Client
        Public Writer As System.IO.StreamWriter
        Public ClassNO As String = ""
        Public GroupName As String = ""
        Public StepNo As String = Nothing
        Public AccumStep As Integer
    End Class

    ReadOnly Clients As New List(Of Client)
    ReadOnly Trials As New Dictionary(Of String, Integer)
    Dim ChatSeconds As Integer

    Sub Main(ByVal args() As String)
        ChatSeconds = Integer.Parse(args(1))
        Dim listener As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("Listening on port " + args(0))
        Do
            Dim socket As System.Net.Sockets.TcpClient = listener.AcceptTcpClient()
            Dim t As New System.Threading.Thread(Sub() Session(socket))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    Sub Session(ByVal socket As System.Net.Sockets.TcpClient)
        Dim c As New Client
        Dim reader As New System.IO.StreamReader(socket.GetStream(), System.Text.Encoding.UTF8)
        c.Writer = New System.IO.StreamWriter(socket.GetStream(), New System.Text.UTF8Encoding(False))
        c.Writer.NewLine = ControlChars.CrLf
        c.Writer.AutoFlush = True
        SyncLock Clients
            Clients.Add(c)
        End SyncLock
        Try
            Dim s As String = reader.ReadLine()
            Do Until s Is Nothing
                Console.WriteLine("Recv<" + s)
                SyncLock Clients
                    Handling_Command(c, s)
                End SyncLock
                s = reader.ReadLine()
            Loop
        Catch ex As Exception
            Console.WriteLine("Error: " + ex.Message)
        End Try
        SyncLock Clients
            Clients.Remove(c)
            End_Trial(c.ClassNO)
        End SyncLock
        socket.Close()
    End Sub

    Sub Send(ByVal c As Client, ByVal s As String)
        Console.WriteLine("Send>" + c.ClassNO + "-" + c.GroupName + " " + s)
        Try
            c.Writer.WriteLine(s)
        Catch ex As Exception
            Console.WriteLine("Error: " + ex.Message)
        End Try
    End Sub

    Function Members(ByVal classNo As String) As List(Of Client)
        Return Clients.FindAll(Function(m) m.ClassNO = classNo AndAlso m.ClassNO <> "")
    End Function

    Sub Handling_Command(ByVal c As Client, ByVal line As String)
        Dim cmd() As String = line.Split(ControlChars.Tab)

        Select Case cmd(0)
            Case "ENTRY"
                If cmd.Length = 3 AndAlso "12345".Contains(cmd(1)) AndAlso cmd(1).Length = 1 _
                   AndAlso "ABCDE".Contains(cmd(2)) AndAlso cmd(2).Length = 1 _
                   AndAlso Not Members(cmd(1)).Exists(Function(m) m IsNot c AndAlso m.GroupName = cmd(2)) Then
                    If Members(cmd(1)).Count = 0 Then Trials(cmd(1)) = 0
                    c.ClassNO = cmd(1)
                    c.GroupName = cmd(2)
                    Send(c, "EXSTART" + vbTab + c.ClassNO + vbTab + c.GroupName)
                Else
                    Send(c, "EERR")
                End If

            Case "STEP"
                If c.ClassNO <> "" Then
                    c.StepNo = cmd(3)
                    End_Trial(c.ClassNO)
                End If

            Case "MSG"
                For Each m As Client In Members(cmd(2))
                    Send(m, line)
                Next
        End Select
    End Sub

    'When every entered group of the class has sent its step, the trial ends.
    Sub End_Trial(ByVal classNo As String)
        Dim group As List(Of Client) = Members(classNo)
        If group.Count = 0 OrElse group.Exists(Function(m) m.StepNo Is Nothing) Then Exit Sub

        For Each m As Client In group
            Dim progress As Integer = Integer.Parse(m.StepNo)
            m.AccumStep += progress
            m.StepNo = Nothing
            Send(m, "PRGRSS" + vbTab + CStr(progress))
        Next

        Dim accum(4) As Integer
        For Each m As Client In group
            accum(Asc(m.GroupName) - Asc("A")) = m.AccumStep
        Next
        Dim alldata As String = "ALLDATA"
        For i As Integer = 0 To 4
            Dim rank As Integer = 1
            For j As Integer = 0 To 4
                If accum(j) > accum(i) Then rank += 1
            Next
            alldata += vbTab + CStr(rank)
        Next
        For i As Integer = 0 To 4
            alldata += vbTab + CStr(accum(i))
        Next

        Trials(classNo) += 1
        Dim chat As Boolean = Array.IndexOf(ChatAfter, Trials(classNo)) >= 0
        For Each m As Client In group
            Send(m, alldata)
            If Trials(classNo) = NoTrial Then
                Send(m, "EXEND")
            ElseIf chat Then
                Send(m, "CHTSTART")
            End If
        Next

        If chat Then
            Dim t As New System.Threading.Thread(
                Sub()
                    System.Threading.Thread.Sleep(ChatSeconds * 1000)
                    SyncLock Clients
                        For Each m As Client In Members(classNo)
                            Send(m, "CHTEND")
                        Next
                    End SyncLock
                End Sub)
            t.IsBackground = True
            t.Start()
        End If
    End Sub

End Module
