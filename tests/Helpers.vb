Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs each test on a new STA thread, in a working folder of its own under a scratch folder whose
''' registry (MONO_REGISTRY_PATH) is never the machine's. The forms' default instances live per
''' thread, so every test starts the programs afresh.
''' </summary>
Public Module Helpers

    Public ReadOnly Scratch As String = MakeScratch()

    Private Function MakeScratch() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "ken2kerio-tests-" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(folder)
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(folder, "registry"))
        Return folder
    End Function

    ' One thread runs every test's forms, as the program runs them on one: Mono's
    ' WindowsFormsSynchronizationContext posts to the thread that first used it.
    Private ReadOnly Jobs As New Concurrent.BlockingCollection(Of Action)
    Private ReadOnly UiThread As Thread = StartUiThread()

    Private Function StartUiThread() As Thread
        Dim t As New Thread(Sub()
                                For Each job As Action In Jobs.GetConsumingEnumerable()
                                    job()
                                Next
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        Return t
    End Function

    ''' <summary>
    ''' Runs body on the forms' thread in a new empty working folder and returns the folder; the
    ''' forms it opened are closed afterwards, so the next start makes new default instances.
    ''' </summary>
    Public Function OnUiThread(body As Action(Of String)) As String
        Dim folder As String = Path.Combine(Scratch, Guid.NewGuid().ToString("N"))
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEventSlim()
        Directory.CreateDirectory(folder)
        Jobs.Add(Sub()
                     Dim old As String = Environment.CurrentDirectory
                     Environment.CurrentDirectory = folder
                     Try
                         body(folder)
                     Catch ex As Exception
                         failure = ex
                     Finally
                         ' What the programs write beside themselves (log, cfg) is not left behind.
                         For Each beside As String In {"log", "cfg"}
                             If Directory.Exists(Path.Combine(Application.StartupPath, beside)) Then Directory.Delete(Path.Combine(Application.StartupPath, beside), True)
                         Next
                         Global.ken2kerio.My.MyProject.Forms.License.Dispose()
                         For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                             f.Dispose()
                         Next
                         Application.DoEvents()
                         Environment.CurrentDirectory = old
                         done.Set()
                     End Try
                 End Sub)
        done.Wait()
        If failure IsNot Nothing Then Throw New Exception(failure.ToString(), failure)
        Return folder
    End Function

    ''' <summary>Sets up the stand-in installations in work\servers and returns that folder.</summary>
    Public Function Installed(work As String) As String
        Return Global.Setup.Setup.Install(Path.Combine(work, "servers"))
    End Function

    ''' <summary>Removes the source server's registry key: no KEN! installed.</summary>
    Public Sub NoSourceServer()
        Registry.LocalMachine.DeleteSubKeyTree("Software\AVM", False)
    End Sub

    ''' <summary>Calls a form's event handler as its control does.</summary>
    Public Sub Handler(form As Object, name As String)
        form.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {form, EventArgs.Empty})
    End Sub

    ''' <summary>A private field of a form.</summary>
    Public Function Field(form As Object, name As String) As Object
        Return form.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
    End Function

    ''' <summary>Processes the form's messages until done returns True (at most 30 seconds).</summary>
    Public Sub Pump(done As Func(Of Boolean))
        Dim until As Date = Now.AddSeconds(30)
        Do Until done() Or Now > until
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' Runs action and then processes messages until done returns True, answering every message box
    ''' that opens meanwhile with reply; returns the boxes' texts.
    ''' </summary>
    Public Function Answering(reply As DialogResult, action As Action, done As Func(Of Boolean)) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If box.GetType().Name = "MessageBoxForm" And box.Visible And box.DialogResult = DialogResult.None Then
                                           texts.Add(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                                           box.DialogResult = reply
                                       End If
                                   Next
                               End Sub
        timer.Start()
        action()
        Pump(done)
        timer.Dispose()
        Return texts
    End Function

End Module
