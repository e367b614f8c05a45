Imports System.IO

''' <summary>
''' Gives the program an empty application data folder, starts NVDA's stand-in when asked, and answers
''' the messages and the file dialog that the window opens, in order, from a timer, keeping their
''' captions. Mono shows each of them as a form of its own while it waits.
''' </summary>
Friend Class Dialogs
    Implements IDisposable

    Public ReadOnly Captions As New List(Of String)
    Public ReadOnly Config As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "app\data")
    Private window As NTMForNVDAWindow
    Private ReadOnly answers As Queue(Of DialogResult)
    Private ReadOnly answered As New List(Of Form)
    Private ReadOnly nvda As Process
    Private WithEvents timer As New Timer With {.Interval = 50}

    ''' <summary>
    ''' Each dialog gets the next of answers, OK when they run out. OK to the file dialog clicks its Open
    ''' button, so it takes the FileName set on it before.
    ''' </summary>
    Public Sub New(ByVal nvdaRunning As Boolean, ByVal ParamArray answers() As DialogResult)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Config)
        If nvdaRunning Then
            Dim root As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            Do Until Directory.Exists(Path.Combine(root.FullName, "stubs"))
                root = root.Parent
            Loop
            nvda = Process.Start(Path.Combine(root.FullName, "stubs", "nvda"))
            Do Until Process.GetProcessesByName("nvda").Length > 0
                Threading.Thread.Sleep(50)
            Loop
        End If
        Me.answers = New Queue(Of DialogResult)(answers)
        ' Takes any quit that an earlier Application.Exit left queued outside a message loop.
        Application.DoEvents()
        timer.Start()
    End Sub

    Public ReadOnly Property Theems As String
        Get
            Return Path.Combine(Config, "nvda", "theems")
        End Get
    End Property

    ''' <summary>Shows the main window; its Load runs as at the start.</summary>
    Public Function Show() As NTMForNVDAWindow
        window = New NTMForNVDAWindow()
        window.Show()
        Return window
    End Function

    ''' <summary>
    ''' A key as the message loop hands it on: first to the form's dialog keys, then to the control.
    ''' </summary>
    Public Shared Sub Press(ByVal target As Control, ByVal key As Keys)
        Dim down As Message = Message.Create(target.Handle, &H100, New IntPtr(key), IntPtr.Zero)
        If target.PreProcessControlMessage(down) <> PreProcessControlState.MessageProcessed Then
            Dim wndProc = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            wndProc.Invoke(target, New Object() {down})
        End If
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs) Handles timer.Tick
        ' Mono shows the same file dialog form again at the next Add.
        answered.RemoveAll(Function(dialog) Not dialog.Visible)
        For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If TypeOf dialog Is NTMForNVDAWindow OrElse answered.Contains(dialog) Then Continue For
            answered.Add(dialog)
            Captions.Add(dialog.Text)
            Dim reply As DialogResult = If(answers.Count > 0, answers.Dequeue(), DialogResult.OK)
            Dim open As Button = Buttons(dialog).FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Open")
            If reply = DialogResult.OK AndAlso open IsNot Nothing Then
                open.PerformClick()
            Else
                dialog.DialogResult = reply
            End If
        Next
    End Sub

    Private Shared Function Buttons(ByVal parent As Control) As IEnumerable(Of Button)
        Return parent.Controls.OfType(Of Button).Concat(parent.Controls.Cast(Of Control).SelectMany(AddressOf Buttons))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
        If window IsNot Nothing Then window.Dispose()
        If nvda IsNot Nothing Then
            nvda.Kill()
            nvda.WaitForExit()
        End If
        Directory.Delete(Path.GetDirectoryName(Config), True)
    End Sub
End Class
