''' <summary>
''' Runs this assembly's xunit tests and ends with the line "N passed, N failed". The program
''' under test starts once per process, so each test class runs in a child process of its own
''' (TESTS names the class). The program opens its first command-line argument as a log, so
''' the children are started with none unless the class names one in its field CommandLine.
''' </summary>
Public Module Runner
    Public Function Main() As Integer
        Dim only As String = Environment.GetEnvironmentVariable("TESTS")
        Dim passed, failed As Integer
        If only Is Nothing Then
            Dim self As String = GetType(Runner).Assembly.Location
            For Each c In GetType(Runner).Assembly.GetTypes().Where(Function(t) t.GetMethods().Any(Function(m) m.GetCustomAttributes(GetType(FactAttribute), True).Any())).OrderBy(Function(t) t.Name)
                Dim psi As New ProcessStartInfo(Process.GetCurrentProcess().MainModule.FileName, """" & self & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
                ' A class may name a command line for the program it starts.
                Dim commandLine = c.GetField("CommandLine")
                If commandLine IsNot Nothing Then psi.Arguments &= " """ & CStr(commandLine.GetValue(Nothing)) & """"
                psi.EnvironmentVariables("TESTS") = c.FullName
                ' A home of its own keeps the program's registry (its last config slot) apart.
                psi.EnvironmentVariables("HOME") = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ixdania-home-" & Guid.NewGuid.ToString("N"))).FullName
                Using p = Process.Start(psi)
                    Dim line As String = p.StandardOutput.ReadLine()
                    Do While line IsNot Nothing
                        If line.StartsWith("PASS ") Then passed += 1
                        If line.StartsWith("FAIL ") Then failed += 1
                        If Not line.EndsWith(" failed") Then Console.WriteLine(line)
                        line = p.StandardOutput.ReadLine()
                    Loop
                    p.WaitForExit()
                    If p.ExitCode <> 0 AndAlso Not failed > 0 Then failed += 1 : Console.WriteLine("FAIL " & c.FullName & " (exit " & p.ExitCode & ")")
                End Using
            Next
        Else
            Dim done As New ManualResetEvent(False)
            Using r = AssemblyRunner.WithoutAppDomain(GetType(Runner).Assembly.Location)
                r.OnTestPassed = Sub(i)
                                     Interlocked.Increment(passed)
                                     Console.WriteLine("PASS " & i.TestDisplayName)
                                 End Sub
                r.OnTestFailed = Sub(i)
                                     Interlocked.Increment(failed)
                                     Console.WriteLine("FAIL " & i.TestDisplayName & vbLf & i.ExceptionMessage & vbLf & i.ExceptionStackTrace)
                                 End Sub
                r.OnExecutionComplete = Sub(i) done.Set()
                r.Start(only, parallel:=False)
                done.WaitOne()
                While r.Status <> AssemblyRunnerStatus.Idle
                    Thread.Sleep(50)
                End While
            End Using
            AppHost.Stop()
        End If
        Console.WriteLine(passed & " passed, " & failed & " failed")
        Console.Out.Flush()
        ' The toolkit's own threads would keep the process alive.
        Environment.Exit(If(failed = 0 AndAlso passed > 0, 0, 1))
        Return 1
    End Function
End Module
