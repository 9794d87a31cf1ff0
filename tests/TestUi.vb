Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's forms on one UI thread for the whole test run, and closes the modal
''' message boxes they open, keeping their text in Messages.
''' </summary>
Public Module TestUi
    Private host As Form
    Private ReadOnly Messages As New List(Of String)

    Private Sub EnsureStarted()
        If host IsNot Nothing Then Return
        Dim started As New ManualResetEvent(False)
        Dim uiThread As New Thread(
            Sub()
                host = New Form()
                Dim handle As IntPtr = host.Handle
                Dim closer As New System.Windows.Forms.Timer With {.Interval = 100}
                AddHandler closer.Tick, AddressOf CloseMessageBoxes
                closer.Start()
                AddHandler Application.ThreadException, AddressOf KeepUnhandled
                started.Set()
                Application.Run()
            End Sub)
        uiThread.IsBackground = True
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.Start()
        started.WaitOne()
    End Sub

    ''' <summary>Keeps what a handler leaves unhandled as a message, so that the UI thread goes on.</summary>
    Private Sub KeepUnhandled(sender As Object, e As ThreadExceptionEventArgs)
        SyncLock Messages
            Messages.Add("Unhandled: " & e.Exception.Message)
        End SyncLock
    End Sub

    Private Sub CloseMessageBoxes(sender As Object, e As EventArgs)
        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            Dim text As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            SyncLock Messages
                Messages.Add(If(text IsNot Nothing, CStr(text.GetValue(box)), box.Text))
            End SyncLock
            box.Close()
        Next
    End Sub

    ''' <summary>Runs the code on the UI thread and returns its result. A call that the UI thread
    ''' does not finish in two minutes fails its test, and every later call fails at once.</summary>
    Public Function Ui(Of T)(code As Func(Of T)) As T
        Return CType(Run(code), T)
    End Function

    Public Sub Ui(code As Action)
        Run(code)
    End Sub

    Private stuck As Boolean

    Private Function Run(code As [Delegate]) As Object
        EnsureStarted()
        If stuck Then Throw New TimeoutException("The UI thread is still in an earlier call")
        Dim pending As IAsyncResult = host.BeginInvoke(code)
        stuck = Not pending.AsyncWaitHandle.WaitOne(TimeSpan.FromMinutes(2))
        If stuck Then Throw New TimeoutException("The UI thread did not finish the call in 2 minutes")
        Return host.EndInvoke(pending)
    End Function

    ''' <summary>Waits, while the UI thread goes on, until the condition holds on it.</summary>
    Public Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 30)
        Dim deadline As Date = Now.AddSeconds(seconds)
        While Not Ui(condition)
            If Now > deadline Then Throw New TimeoutException("Condition not met in " & seconds & " s")
            Thread.Sleep(100)
        End While
    End Sub

    ''' <summary>The message box texts seen since the last call.</summary>
    Public Function TakeMessages() As List(Of String)
        SyncLock Messages
            Dim seen As New List(Of String)(Messages)
            Messages.Clear()
            Return seen
        End SyncLock
    End Function
End Module
