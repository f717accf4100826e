Imports System.Threading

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

End Module
