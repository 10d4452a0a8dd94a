Imports System.Diagnostics
Imports System.Text.RegularExpressions
Imports System.Threading

Public Class OneCopyTests
    ' Runs the program itself twice, each copy a process named after it, as the start command does.
    <Fact>
    Sub SecondStartAsksRunningCopyToShowItselfAndEnds()
        ' A fresh HOME keeps this run's registry, which Mono stores under $HOME/.mono/registry,
        ' apart from the other tests.
        Dim home = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(home)
        Dim runtime = Path.Combine(home, "ねこまみれふせん")
        ' The runtime running the tests is copied under the program's name and is given the
        ' program's exe to run.
        File.Copy(Process.GetCurrentProcess().MainModule.FileName, runtime)
        Dim values = Path.Combine(home, ".mono/registry/CurrentUser/software/ねこまみれふせん/values.xml")
        ' Reads the digit of the Visible value from values.xml, or "" before that file exists.
        Dim visible = Function() If(File.Exists(values), Regex.Match(File.ReadAllText(values), "name=""Visible""\s+type=""string"">(\d)<").Groups(1).Value, "")
        Dim start = Function()
                        Dim info As New ProcessStartInfo(runtime, """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ねこまみれふせん.exe") & """") With {.UseShellExecute = False}
                        info.EnvironmentVariables("HOME") = home
                        Return Process.Start(info)
                    End Function
        Dim first = start()
        Try
            Dim until = DateTime.Now.AddSeconds(60)
            ' Waits up to 60 seconds for the first copy to mark itself visible.
            While visible() <> "1" AndAlso DateTime.Now < until
                Thread.Sleep(200)
            End While
            Dim second = start()
            Assert.True(second.WaitForExit(60000))
            Assert.Equal(0, second.ExitCode)
            ' The second copy must end on its own with code 0 while the first keeps running.
            Assert.False(first.HasExited)
            ' The second copy left "0"; the running copy's timer answers with "1".
            until = DateTime.Now.AddSeconds(10)
            While visible() <> "1" AndAlso DateTime.Now < until
                Thread.Sleep(200)
            End While
            Assert.Equal("1", visible())
        Finally
            ' The first copy is killed whether or not the assertions pass.
            first.Kill()
        End Try
    End Sub
End Class
