''' <summary>
''' Runs one Form1 as the program does, on a UI thread of its own, and plays its server on a
''' TcpListener of this machine. The dialogs that the form shows are closed by a timer on the UI
''' thread, and their captions are kept in Captions.
''' </summary>
Public Class Harness
    Implements IDisposable

    Public Form As Form1
    Public ReadOnly Captions As New List(Of String)
    Private Client As System.Net.Sockets.TcpClient
    Private ReadOnly Listener As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0)
    Private Reader As StreamReader
    Private Writer As StreamWriter
    Private ReadOnly Shown As New System.Threading.ManualResetEvent(False)
    Public ReadOnly UiThread As New System.Threading.Thread(AddressOf RunForm)

    ''' <param name="listen">False leaves no server listening at the port that IPPort.txt names.</param>
    Public Sub New(Optional ByVal listen As Boolean = True)
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Listener.Start()
        File.WriteAllText("IPPort.txt", "IPAddress=localhost" + vbCrLf + "PortNo=" +
                          CStr(CType(Listener.LocalEndpoint, System.Net.IPEndPoint).Port) + vbCrLf)
        If Not listen Then Listener.Stop()
        UiThread.SetApartmentState(System.Threading.ApartmentState.STA)
        UiThread.Start()
        If listen Then
            Dim accept = Listener.AcceptTcpClientAsync()
            Assert.True(accept.Wait(10000), "Form1 did not connect")
            Client = accept.Result
            Client.ReceiveTimeout = 10000
            Reader = New StreamReader(Client.GetStream(), System.Text.Encoding.UTF8)
            Writer = New StreamWriter(Client.GetStream(), New System.Text.UTF8Encoding(False))
            Writer.NewLine = vbCrLf
            Writer.AutoFlush = True
            Assert.True(Shown.WaitOne(10000), "Form1 was not shown")
        End If
    End Sub

    Private Sub RunForm()
        Dim closer As New Timer With {.Interval = 50}
        AddHandler closer.Tick, AddressOf CloseDialogs
        closer.Start()
        Form = New Form1
        AddHandler Form.Shown, Sub() Shown.Set()
        Application.Run(Form)
        closer.Dispose()
    End Sub

    Private Sub CloseDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Dialogs()
            SyncLock Captions
                Captions.Add(f.Text)
            End SyncLock
            f.Close()
        Next
    End Sub

    Private Shared Function Dialogs() As Form()
        Return Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToArray()
    End Function

    ''' <summary>Runs f on the UI thread once no dialog is open, and returns what it returns.</summary>
    Public Function Ui(Of T)(ByVal f As Func(Of T)) As T
        Until(Function() CBool(Form.Invoke(New Func(Of Boolean)(Function() Dialogs().Length = 0))))
        Return CType(Form.Invoke(f), T)
    End Function

    Public Sub Run(ByVal a As Action)
        Ui(Function() As Boolean
               a()
               Return True
           End Function)
    End Sub

    Public Sub Click(ByVal button As Button)
        Run(Sub() button.PerformClick())
    End Sub

    ''' <summary>Enters class 1 and group A, and answers EXSTART.</summary>
    Public Sub Enter()
        Run(Sub()
                Form.numClass.Value = 1
                Form.domGroup.SelectedIndex = 0
            End Sub)
        Click(Form.btnEntry)
        Assert.Equal("ENTRY" + vbTab + "1" + vbTab + "A", Receive())
        Send("EXSTART" + vbTab + "1" + vbTab + "A")
        Dialog("実験開始")
        Until(Function() Ui(Function() Form.btnStep.Enabled))
    End Sub

    Public Sub Until(ByVal condition As Func(Of Boolean))
        Dim deadline As DateTime = DateTime.Now.AddSeconds(10)
        Do Until condition()
            Assert.True(DateTime.Now < deadline, "timed out")
            System.Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>Waits until the next dialog with this caption has been shown and closed.</summary>
    Public Sub Dialog(ByVal caption As String)
        Until(Function()
                  SyncLock Captions
                      Return Captions.Remove(caption)
                  End SyncLock
              End Function)
        Ui(Function() True)
    End Sub

    Public Sub Send(ByVal line As String)
        Writer.WriteLine(line)
    End Sub

    Public Function Receive() As String
        Return Reader.ReadLine()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If UiThread.IsAlive Then Form.BeginInvoke(New Action(AddressOf Form.Close))
        UiThread.Join(10000)
        If Client IsNot Nothing Then Client.Close()
        Listener.Stop()
    End Sub
End Class
