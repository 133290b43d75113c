Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs BattleCraft inside the test process the way its compiled Sub Main does, through
''' My.Application.Run on a UI thread of its own, and reaches its default MainForm there.
''' </summary>
Public Module TheProgram
    Public Form As MainForm
    Public ReadOnly ConfigFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(APP).Assembly.Location), "config.xml")
    Private UIThread As Thread

    ''' <summary>
    ''' Starts the program unless it runs; the first start in this process is a first boot.
    ''' </summary>
    Public Function Start() As MainForm
        If Form IsNot Nothing AndAlso Not Form.IsDisposed Then Return Form
        If UIThread Is Nothing Then IO.File.Delete(ConfigFile)
        UIThread = New Thread(Sub() BattleCraft.My.MyProject.Application.Run(New String() {}))
        UIThread.SetApartmentState(ApartmentState.STA)
        UIThread.IsBackground = True
        UIThread.Start()
        WaitFor(Function() Application.OpenForms.OfType(Of MainForm).Any(Function(F) Not F.IsDisposed))
        Form = Application.OpenForms.OfType(Of MainForm).First(Function(F) Not F.IsDisposed)
        Dim HasShown As FieldInfo = GetType(MainForm).GetField("HasShown", BindingFlags.NonPublic Or BindingFlags.Instance)
        WaitFor(Function() HasShown.GetValue(Form))
        Return Form
    End Function

    ''' <summary>
    ''' Quits as APP.Unload does once the settings are dealt with.
    ''' </summary>
    Public Sub Quit()
        Start()
        UI(Sub()
               Form.HideWindow()
               APP.Quit()
           End Sub)
        Assert.True(UIThread.Join(20000))
    End Sub

    ''' <summary>
    ''' Quits and starts again, from a new config.xml when Fresh.
    ''' </summary>
    Public Function Restart(Optional ByVal Fresh As Boolean = False) As MainForm
        Quit()
        If Fresh Then IO.File.Delete(ConfigFile)
        Return Start()
    End Function

    Public Sub UI(ByVal Work As Action)
        Form.Invoke(Work)
    End Sub

    Public Function UI(Of T)(ByVal Work As Func(Of T)) As T
        Return Form.Invoke(Work)
    End Function

    ''' <summary>
    ''' Runs Work on the UI thread, answers the message box it shows with Reply and returns the
    ''' box's message.
    ''' </summary>
    Public Function Answer(ByVal Work As Action, ByVal Reply As DialogResult) As String
        Dim Running As IAsyncResult = Form.BeginInvoke(Work)
        Dim Box As Form = Nothing
        WaitFor(Function()
                    Box = Application.OpenForms.OfType(Of Form).FirstOrDefault(Function(F) F.GetType.Name = "MessageBoxForm")
                    Return Box IsNot Nothing AndAlso Box.Visible
                End Function)
        Dim Message As String = Box.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Box)
        Box.Invoke(Sub() Box.DialogResult = Reply)
        Form.EndInvoke(Running)
        Return Message
    End Function

    ''' <summary>
    ''' Presses a key on a control, raising its KeyDown as the keyboard does. Call on the UI thread.
    ''' </summary>
    Public Sub Press(ByVal Target As Control, ByVal Key As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, {New KeyEventArgs(Key)})
    End Sub

    Public Sub WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 15)
        Dim Until As Date = Now.AddSeconds(Seconds)
        Do Until Condition()
            If Now > Until Then Throw New TimeoutException("waited " & Seconds & " s")
            Thread.Sleep(50)
        Loop
    End Sub
End Module
