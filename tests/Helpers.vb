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

    ''' <summary>Runs body in a new empty working folder and returns the folder.</summary>
    Public Function OnUiThread(body As Action(Of String)) As String
        Dim work As String = Path.Combine(Scratch, Guid.NewGuid().ToString("N"))
        Dim failure As Exception = Nothing
        Directory.CreateDirectory(work)
        Dim t As New Thread(Sub()
                                Dim old As String = Environment.CurrentDirectory
                                Environment.CurrentDirectory = work
                                Try
                                    body(work)
                                Catch ex As Exception
                                    failure = ex
                                Finally
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        f.Dispose()
                                    Next
                                    Environment.CurrentDirectory = old
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.ToString(), failure)
        Return work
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

End Module
