Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Xunit.Runners

'Runs the tests in this process, one after another (see README): the program's data files lie beside
'this exe. The program's user data goes to a new folder, and its site is a site stand-in reached
'through http_proxy that offers version 311 for update.
Module Runner
    Function Main() As Integer
        Dim home As String = Path.Combine(Path.GetTempPath(), "zalmenia-tests-" & Process.GetCurrentProcess().Id)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home)
        ProgramTest.MainSite = New Site(311)
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & ProgramTest.MainSite.Port)
        Dim passed As Integer = 0, failed As Integer = 0
        Dim done As New ManualResetEvent(False)
        Using runner As AssemblyRunner = AssemblyRunner.WithoutAppDomain(Assembly.GetExecutingAssembly().Location)
            runner.OnTestPassed = Sub(info) Interlocked.Increment(passed)
            runner.OnTestFailed = Sub(info)
                                      Interlocked.Increment(failed)
                                      Console.WriteLine("FAIL " & info.TestDisplayName & ": " & info.ExceptionMessage & vbLf & info.ExceptionStackTrace)
                                  End Sub
            runner.OnExecutionComplete = Sub(info) done.Set()
            runner.Start(parallel:=False)
            done.WaitOne()
            Do While runner.Status <> AssemblyRunnerStatus.Idle
                Thread.Sleep(100)
            Loop
        End Using
        ProgramTest.MainSite.Dispose()
        Console.WriteLine(passed & " passed, " & failed & " failed")
        Return If(failed > 0, 1, 0)
    End Function
End Module
