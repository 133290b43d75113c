''' <summary>
''' The errors that end the program, seen in a copy of it run as its own process, as the
''' start runs it: through a copy of Mono named after the program. Its message box is answered on
''' the display with xdotool.
''' </summary>
Public Class ErrorTests
    Implements IDisposable
    Private ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath, "battlecraft-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Dim Built As String = IO.Path.GetDirectoryName(New Uri(GetType(APP).Assembly.CodeBase).LocalPath)
        IO.Directory.CreateDirectory(Folder)
        For Each File As String In IO.Directory.GetFiles(Built, "BattleCraft.exe*").Concat(IO.Directory.GetFiles(Built, "*.dll"))
            IO.File.Copy(File, IO.Path.Combine(Folder, IO.Path.GetFileName(File)))
        Next
        IO.File.Copy("/usr/bin/mono-sgen", IO.Path.Combine(Folder, "BattleCraft"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Starts the copy; with Hosts, in a mount namespace where that file is /etc/hosts; with
    ''' NoRawSockets, without the right to make raw sockets.
    ''' </summary>
    Private Function Run(Optional ByVal Hosts As String = Nothing, Optional ByVal NoRawSockets As Boolean = False) As Process
        Dim Start As New ProcessStartInfo(IO.Path.Combine(Folder, "BattleCraft"), "BattleCraft.exe") With {.WorkingDirectory = Folder, .UseShellExecute = False}
        If Hosts IsNot Nothing Then
            Start.Arguments = "-m sh -c ""mount --bind " & Hosts & " /etc/hosts && exec ./BattleCraft BattleCraft.exe"""
            Start.FileName = "unshare"
        ElseIf NoRawSockets Then
            Start.Arguments = "--bounding-set -net_raw ./BattleCraft BattleCraft.exe"
            Start.FileName = "setpriv"
        End If
        Return Process.Start(Start)
    End Function

    Private Shared Function Xdotool(ByVal Arguments As String) As String
        Using X As Process = Process.Start(New ProcessStartInfo("xdotool", Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim Output As String = X.StandardOutput.ReadToEnd
            X.WaitForExit()
            Return Output.Trim
        End Using
    End Function

    Private Shared Function Windows() As String()
        Return Xdotool("search --onlyvisible --name ""^BattleCraft (- )?1.0.0$""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>
    ''' Waits for a message box of the program's, a window not among Shown, and clicks its OK
    ''' button, at the middle of its foot. Returns the box.
    ''' </summary>
    Private Shared Function ClickOKOnTheMessage(ByVal Shown() As String) As String
        Dim Box As String = Nothing
        WaitFor(Function()
                    Box = Windows.Except(Shown).FirstOrDefault
                    Return Box IsNot Nothing
                End Function, 30)
        Dim Geometry As Dictionary(Of String, Integer) = Xdotool("getwindowgeometry --shell " & Box).Split(CChar(vbLf)).ToDictionary(Function(L) L.Split("="c)(0), Function(L) CInt(L.Split("="c)(1)))
        Xdotool("mousemove " & (Geometry("X") + Geometry("WIDTH") \ 2) & " " & (Geometry("Y") + Geometry("HEIGHT") - 23) & " click 1")
        Return Box
    End Function

    <Fact>
    Public Sub ASecondCopyIsRefusedAndEnds()
        Dim First As Process = Run()
        Try
            WaitFor(Function() IO.File.Exists(IO.Path.Combine(Folder, "config.xml")), 30)
            Threading.Thread.Sleep(3000)
            Dim Shown() As String = Windows()
            Using Second As Process = Run()
                ClickOKOnTheMessage(Shown)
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
            ClickOKOnTheMessage(Shown)
            Assert.True(Program.WaitForExit(10000))
        End Using
        Assert.Equal("<PreferenceData><PORTS>", IO.File.ReadAllText(IO.Path.Combine(Folder, "config.xml")))
    End Sub

    <Fact>
    Public Sub AHostNameThatDoesNotResolveEndsTheProgram()
        Dim Hosts As String = IO.Path.Combine(Folder, "hosts")
        IO.File.WriteAllText(Hosts, "127.0.0.1 localhost" & vbLf)
        Dim Shown() As String = Windows()
        Using Program As Process = Run(Hosts)
            ClickOKOnTheMessage(Shown)
            Assert.True(Program.WaitForExit(10000))
        End Using
    End Sub

    <Fact>
    Public Sub AFirstStartWithoutRawSocketsEndsWithoutWritingConfigXml()
        Dim Shown() As String = Windows()
        Using Program As Process = Run(NoRawSockets:=True)
            Dim Reason As String = ClickOKOnTheMessage(Shown)
            ClickOKOnTheMessage(Shown.Concat({Reason}).ToArray)
            Assert.True(Program.WaitForExit(10000))
        End Using
        Assert.False(IO.File.Exists(IO.Path.Combine(Folder, "config.xml")))
    End Sub
End Class
