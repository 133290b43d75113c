''' <summary>
''' The errors that end the program (J18), seen in a copy of it run as its own process, as the
''' start runs it: through a copy of Mono named after the program. Its message box is answered on
''' the display with xdotool.
''' </summary>
Public Class ErrorTests
    Implements IDisposable
    Private ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath, "battlecraft-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Dim Built As String = IO.Path.GetDirectoryName(New Uri(GetType(APP).Assembly.CodeBase).LocalPath)
        IO.Directory.CreateDirectory(Folder)
        For Each File As String In IO.Directory.GetFiles(Built, "BattleCraft.exe*").Concat(IO.Directory.GetFiles(Built, "System.*.dll"))
            IO.File.Copy(File, IO.Path.Combine(Folder, IO.Path.GetFileName(File)))
        Next
        IO.File.Copy("/usr/bin/mono-sgen", IO.Path.Combine(Folder, "BattleCraft"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(Folder, True)
    End Sub

    Private Function Run() As Process
        Return Process.Start(New ProcessStartInfo(IO.Path.Combine(Folder, "BattleCraft"), "BattleCraft.exe") With {.WorkingDirectory = Folder, .UseShellExecute = False})
    End Function

    Private Shared Function Xdotool(ByVal Arguments As String) As String
        Using X As Process = Process.Start(New ProcessStartInfo("xdotool", Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim Output As String = X.StandardOutput.ReadToEnd
            X.WaitForExit()
            Return Output.Trim
        End Using
    End Function

    Private Shared Function Windows() As String()
        Return Xdotool("search --onlyvisible --name ""^BattleCraft 1.0.0$""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>
    ''' Waits for a message box of the program's, a window not among Shown, and presses Enter on it.
    ''' </summary>
    Private Shared Sub PressEnterOnTheMessage(ByVal Shown() As String)
        Dim Box As String = Nothing
        WaitFor(Function()
                    Box = Windows.Except(Shown).FirstOrDefault
                    Return Box IsNot Nothing
                End Function, 30)
        Xdotool("windowfocus --sync " & Box & " key Return")
    End Sub

    <Fact>
    Public Sub ASecondCopyIsRefusedAndEnds()
        Dim First As Process = Run()
        Try
            WaitFor(Function() IO.File.Exists(IO.Path.Combine(Folder, "config.xml")), 30)
            Threading.Thread.Sleep(3000)
            Dim Shown() As String = Windows()
            Using Second As Process = Run()
                PressEnterOnTheMessage(Shown)
                Assert.True(Second.WaitForExit(10000))
            End Using
            Assert.False(First.HasExited)
        Finally
            First.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ABrokenConfigXmlEndsTheProgramAndIsLeftAsItIs()
        IO.File.WriteAllText(IO.Path.Combine(Folder, "config.xml"), "<PreferenceData><PORTS>")
        Dim Shown() As String = Windows()
        Using Program As Process = Run()
            PressEnterOnTheMessage(Shown)
            Assert.True(Program.WaitForExit(10000))
        End Using
        Assert.Equal("<PreferenceData><PORTS>", IO.File.ReadAllText(IO.Path.Combine(Folder, "config.xml")))
    End Sub
End Class
