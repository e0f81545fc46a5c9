' Test harness: starts the program's own objects once, as Sub Main does after the login (signed in
' as the built-in administrator), shows the main window, answers the program's modal dialogs and
' runs unit stand-ins (stubs/NEOUnit) on loopback addresses.
Imports System.Threading
Imports NEOc

' The program keeps one project and one session in shared state: tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module TestApp
    Private started As Boolean
    Private uiContext As SynchronizationContext

    ''' <summary>Texts of the dialogs answered since the last call of Answered().</summary>
    Private ReadOnly seen As New List(Of String)
    Private answers As New Queue(Of DialogResult)

    ''' <summary>What to do with a modal window that is not a message (on its own thread); default: close it.</summary>
    Friend OnWindow As Action(Of Form)

    ''' <summary>Starts the program once: settings, tables, GUI objects, timers, main window.</summary>
    Friend Sub Start()
        ' xunit gives each test a context of its own: the program's objects (device events) post to the window thread's.
        ' A test may run on another thread than the first: it takes the culture the program gave its window thread.
        If started Then SynchronizationContext.SetSynchronizationContext(uiContext) : Thread.CurrentThread.CurrentCulture = clsNEOcGUI.currentCulture : Return
        started = True
        mdlMain.pInitApp()
        ' Mono's own windows (file dialogs) now and then fail to paint: the test goes on instead of the
        ' program's error report closing it, and the exception is printed.
        RemoveHandler Application.ThreadException, DirectCast([Delegate].CreateDelegate(GetType(ThreadExceptionEventHandler),
            GetType(mdlMain).GetMethod("Application_ThreadException", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)), ThreadExceptionEventHandler)
        AddHandler Application.ThreadException, Sub(sender, e) Console.WriteLine("Exception in a window: " & e.Exception.ToString())
        My.User.CurrentPrincipal = New clsIPrincipal(ConfigurationManager.AppSettings("adnm"), "neoc1234")
        clsNEOcGUI.currentProfile = CType(My.User.CurrentPrincipal, clsIPrincipal).GetRole()
        clsNEOcGUI.StartScreen = Screen.PrimaryScreen
        mdlMain.pCreateMainWindows()
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() pKeepFromFinalizers()
        Dim answerer As New Thread(AddressOf pAnswerDialogs) With {.IsBackground = True}
        answerer.Start()
        clsNEOcGUI.frmMain.Show()
        uiContext = New WindowsFormsSynchronizationContext()
        SynchronizationContext.SetSynchronizationContext(uiContext)
        Pump(2000)
    End Sub

    ''' <summary>Runs the message loop for ms milliseconds, so timers and Invoke calls run.</summary>
    Friend Sub Pump(ms As Integer)
        Dim t = Date.Now.AddMilliseconds(ms)
        Do While Date.Now < t
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>Runs the message loop until done, for seconds at most.</summary>
    Friend Sub Wait(done As Func(Of Boolean), Optional seconds As Integer = 15)
        Dim t = Date.Now.AddSeconds(seconds)
        Do Until done() OrElse Date.Now > t
            Pump(100)
        Loop
    End Sub

    ''' <summary>Answers the next dialogs with these results (default: the dialog's first button).</summary>
    Friend Sub Answer(ParamArray results As DialogResult())
        SyncLock seen
            answers = New Queue(Of DialogResult)(results)
        End SyncLock
    End Sub

    ''' <summary>The texts of the dialogs answered since the last call, and clears them.</summary>
    Friend Function Answered() As String()
        SyncLock seen
            Dim r = seen.ToArray()
            seen.Clear()
            Return r
        End SyncLock
    End Function

    Private Sub pAnswerDialogs()
        Do
            Thread.Sleep(100)
            Try
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    If Not f.Visible OrElse Not f.Modal Then Continue For
                    Dim d = TryCast(f, clsFrmDialog)
                    If d Is Nothing Then
                        Dim w = f, h = OnWindow
                        f.BeginInvoke(Sub() If h IsNot Nothing Then h(w) Else w.Close())
                        Thread.Sleep(300)
                        Continue For
                    End If
                    If d.fbIsWaiting() Then Continue For
                    Dim res As DialogResult = Nothing
                    SyncLock seen
                        ' A progress dialog (Cancel only) runs until its job hides it, unless a Cancel is queued.
                        If answers.Count = 0 AndAlso {d.btn1, d.btn2, d.btn3}.Where(Function(x) x.Visible).All(Function(x) x.DialogResult = DialogResult.Cancel) Then Continue For
                        seen.Add(d.lblDialogText.Text & If(d.tbxDialogLongText.Visible, d.tbxDialogLongText.Text, ""))
                        If answers.Count > 0 Then res = answers.Dequeue()
                    End SyncLock
                    d.BeginInvoke(Sub()
                                      Dim b = {d.btn1, d.btn2, d.btn3}.FirstOrDefault(Function(x) x.Visible AndAlso (res = Nothing OrElse x.DialogResult = res))
                                      d.DialogResult = If(b IsNot Nothing, b.DialogResult, DialogResult.OK)
                                  End Sub)
                    Thread.Sleep(300)
                Next
            Catch ex As InvalidOperationException
            End Try
        Loop
    End Sub

    ''' <summary>At the end of the run Mono finalizes the windows the program still holds, in no order and off their
    ''' thread (a tool-strip host lays out its control, whose font is gone, and the unload times out): what the
    ''' program holds is left to the process's end.</summary>
    Private ReadOnly Kept As String() = {"NEOc", "LOG", "MELDAREL.Device", "System.Windows.Forms", "System.Drawing"}
    Private Sub pKeepFromFinalizers()
        Dim seen As New HashSet(Of Object)(New SameObject), todo As New Stack(Of Object)
        Const Fields = Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly
        ' From what the program's main modules hold, through its own, the windows' and the device library's objects
        ' (other types lead to the whole runtime; a static field of another module may start that module now).
        For Each t In {GetType(mdlMain), GetType(clsNEOcGUI)}
            For Each f In t.GetFields(Fields Or Reflection.BindingFlags.Static).Where(Function(x) Not x.IsLiteral)
                todo.Push(f.GetValue(Nothing))
            Next
        Next
        Do While todo.Count > 0
            Dim o = todo.Pop()
            If o Is Nothing OrElse Not Kept.Contains(o.GetType().Assembly.GetName().Name) AndAlso Not TypeOf o Is Array AndAlso Not TypeOf o Is ICollection OrElse o.GetType().IsPrimitive OrElse Not seen.Add(o) Then Continue Do
            GC.SuppressFinalize(o)
            If TypeOf o Is Array Then
                If Not o.GetType().GetElementType().IsPrimitive Then
                    For Each x In CType(o, Array) : todo.Push(x) : Next
                End If
                Continue Do
            End If
            Dim t = o.GetType()
            Do While t IsNot Nothing
                For Each f In t.GetFields(Fields Or Reflection.BindingFlags.Instance).Where(Function(x) Not x.FieldType.IsPrimitive)
                    todo.Push(f.GetValue(o))
                Next
                t = t.BaseType
            Loop
        Loop
    End Sub

    Private Class SameObject : Implements IEqualityComparer(Of Object)
        Public Overloads Function Equals(x As Object, y As Object) As Boolean Implements IEqualityComparer(Of Object).Equals
            Return x Is y
        End Function
        Public Overloads Function GetHashCode(o As Object) As Integer Implements IEqualityComparer(Of Object).GetHashCode
            Return Runtime.CompilerServices.RuntimeHelpers.GetHashCode(o)
        End Function
    End Class

    ''' <summary>Starts a unit stand-in on ip:60000 with a fresh folder; dispose to stop it.</summary>
    Friend Function StartUnit(ip As String, Optional model As Integer = 0, Optional name As String = "NEO") As Process
        Dim exe = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "NEOUnit", "bin", "Debug", "NEOUnit.exe"))
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "neounit-test-" & ip & "-" & Guid.NewGuid().ToString("N"))
        Dim p = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" --ip {1} --dir ""{2}"" --model {3} --name {4}", exe, ip, dir, model, name)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        p.StandardOutput.ReadLineAsync().Wait(10000)   ' the stand-in prints one line once it listens (now and then the line never comes)
        Return p
    End Function
End Module
