' Holds application-wide shared state and runs the startup, notification and shutdown sequences
' around the main form. Initialize loads or creates the configuration, ends a second running
' instance, starts packet monitors on every local IPv4 address and, if configured, raises
' CreateProxy, whose handler builds the shared IRC proxy. EndInitialize and ShowMessage are called
' from receive threads and move their UI work onto the first open form with a blocking Invoke.
' Shutdown goes Unload, CheckSettingChanged, then Quit, while RaiseErr may end the process through
' the private Quit overload.
Imports System.Windows.Forms

Public Class APP

    Public Shared Name As String = Application.ProductName
    Public Shared Version As String = Application.ProductVersion
    Public Shared Version_Name As String = Name & " - " & Version & vbCrLf & vbCrLf & "created by lanravia"

    ''' <summary>
    ''' Stays Nothing until CreateNewProxy runs, which only happens when IRC_USEPROXY is set;
    ''' TCP_Filter and UDP_Packet test it before reading IRC.P.
    ''' </summary>
    Public Shared IRC As Proxy_IRC

    ''' <summary>
    ''' IRCPサーバーを立てるデリゲート
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Event CreateProxy(ByRef RemoteHost As String, ByRef RemotePort As UInt16, ByRef LocalPort As UInt16)

    ''' <summary>
    ''' Ignores its ByRef arguments and reads the same three Consts.Preference fields that
    ''' Initialize passes, so each raise replaces IRC with a fresh proxy.
    ''' </summary>
    Public Shared Sub CreateNewProxy(ByRef RemoteHost As String, ByRef RemotePort As UInt16, ByRef LocalPort As UInt16) Handles MyClass.CreateProxy
        IRC = New Proxy_IRC()
        IRC.Create(Consts.Preference.IRC_SERVER, Consts.Preference.IRC_REMOTEPORT, Consts.Preference.IRC_LOCALPORT)
    End Sub

    Private Delegate Sub InvokeDelegate()

    ''' <summary>
    ''' Control.Invoke blocks the calling thread until Invoke_EndInit has run on the UI thread; with
    ''' no open form, OpenForms(0) throws.
    ''' </summary>
    Public Shared Sub EndInitialize()
        Application.OpenForms(0).Invoke(New InvokeDelegate(AddressOf Invoke_EndInit))
    End Sub

    ''' <summary>
    ''' Packs the three balloon values into one argument, since Invoke hands them to a
    ''' single-parameter delegate.
    ''' </summary>
    Private Structure InvokeMessage
        Dim Title As String
        Dim Message As String
        Dim Time As Integer
    End Structure
    Private Delegate Sub InvokeMessageDelegate(ByVal MSG As InvokeMessage)

    Private Shared Sub Invoke_EndInit()
        With MainForm
            .IconAnimator.Enabled = False
            .NotifyIcon.Text = APP.Name & " " & APP.Version
            .NotifyIcon.Icon = My.Resources.icon
            .MENU_ENABLE.Enabled = True
            .MENU_ENABLE.Checked = True
            If Self_Diagnosis.FirstBoot Then
                .ShowWindow()
                .InfoListChannel()
            End If
        End With
    End Sub

    Public Shared Sub Initialize()
        MainForm.NotifyIcon.Text = APP.Name & " " & APP.Version & vbCrLf & vbCrLf & "IRC検出中 ..."
        ' A failed load is treated as a first run: the animator tag is set, self-diagnosis runs
        ' and a new XML file is created.
        If Not XML.Load() Then
            MainForm.IconAnimator.Tag = 2
            Self_Diagnosis.Start()
            XML.CreateNewXML()
        End If
        ' Runs after the configuration is loaded; a second instance ends here through RaiseErr(3)
        ' without saving.
        CheckDualBoot()
        MainForm.SetForm()
        ' Monitors start before APP_ENABLE is set, so packets arriving before the end of
        ' Initialize are received but not filtered.
        IP_Sortage.IP_Sortage.GetIPAddresses()

        If Consts.Preference.IRC_USEPROXY Then
            RaiseEvent CreateProxy(Consts.Preference.IRC_SERVER, Consts.Preference.IRC_REMOTEPORT, Consts.Preference.IRC_LOCALPORT)
        End If

        XML.Save(False)
        Consts.APP_ENABLE = True
    End Sub

    ''' <summary>
    ''' Time is in milliseconds, 5000 by default, and reaches ShowBalloonTip unchanged; the caller
    ''' waits until Invoke_ShowMSG has run on the UI thread.
    ''' </summary>
    Public Shared Sub ShowMessage(ByVal Title As String, ByVal MSG As String, Optional ByRef Time As Integer = 5000)
        Dim p As New InvokeMessage
        p.Title = Title
        p.Message = MSG
        p.Time = Time
        Application.OpenForms(0).Invoke(New InvokeMessageDelegate(AddressOf Invoke_ShowMSG), p)
    End Sub

    Private Shared Sub Invoke_ShowMSG(ByVal MSG As InvokeMessage)
        ShowBaloon(MSG.Title, MSG.Message, MSG.Time)
    End Sub

    Public Shared Sub ShowBaloon(ByRef Title As String, ByRef Msg As String, ByRef Time As Integer)
        MainForm.NotifyIcon.BalloonTipTitle = Title
        MainForm.NotifyIcon.BalloonTipText = vbCrLf & Msg
        MainForm.NotifyIcon.ShowBalloonTip(Time)
    End Sub

#Region "終了処理"

    Public Shared Function CheckSettingChanged() As Boolean
        ' An enabled BTN_SAVE is the unsaved-changes flag: Yes saves, No clears the flag and
        ' continues, Cancel returns False so Unload stops.
        If MainForm.BTN_SAVE.Enabled Then
            Dim ANS As Integer = MsgBox("設定は変更されています。保存しますか？", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Information, Name & " - " & Version)
            If ANS = MsgBoxResult.Yes Then
                Preferences.Preferences.SavePreference()
            ElseIf ANS = MsgBoxResult.No Then
                MainForm.BTN_SAVE.Enabled = False
            ElseIf ANS = MsgBoxResult.Cancel Then
                Return False
            End If
        End If
        Return True
    End Function

    Public Shared Sub Unload()
        If Not CheckSettingChanged() Then Exit Sub
        MainForm.HideWindow()
        XML.Save(True)
        Quit()
    End Sub

    ''' <summary>
    ''' Closes the forwarded ports, on this thread so that leaving does not cut the close short,
    ''' and leaves through the message loop. The private overload ends the process at once
    ''' without closing ports.
    ''' </summary>
    Public Shared Sub Quit()
        MainForm.NotifyIcon.Visible = False
        Port_Forwarding.Port_Forwarding.Close(Consts.Preference.PORTS, True)
        Application.Exit()
    End Sub

    Private Shared Sub Quit(ByRef IsSave As Boolean)
        If IsSave Then XML.Save(False)
        MainForm.NotifyIcon.Visible = False
        End
    End Sub

#End Region

    ''' <summary>
    ''' ID 5 warns and continues; every other ID, including unknown ones, ends the process. Only ID
    ''' 2 saves settings first.
    ''' </summary>
    Public Shared Sub RaiseErr(ByRef ID As Integer)
        Dim ERRMSG As String = ""
        Dim ERRTITLE As String = Name & " " & Version
        Dim BTN As MsgBoxStyle
        Dim EXIT_F As Boolean = False
        Dim EMERGENCY_F As Boolean = False

        Select Case ID
            Case 1
                ERRMSG = "IPアドレスが取得できません。プログラムを終了します。"
                BTN = MsgBoxStyle.Critical
                EXIT_F = True
            Case 2
                ERRMSG = "ソケットの初期化に失敗したか、プロミスキャスモードが利用できません。プログラムを終了します。"
                BTN = MsgBoxStyle.Critical
                EXIT_F = True
                EMERGENCY_F = True
            Case 3
                ERRMSG = "二重起動はできません。"
                BTN = MsgBoxStyle.Exclamation
                EXIT_F = True
            Case 4
                ERRMSG = "config.xml が破損しています。プログラムを終了します。"
                BTN = MsgBoxStyle.Critical
                EXIT_F = True
            Case 5
                ERRMSG = "値が不正です"
                BTN = MsgBoxStyle.Exclamation
            Case Else
                ERRMSG = "不明なエラーです。ID = " & ID
                BTN = MsgBoxStyle.Critical
                EXIT_F = True
        End Select

        ' The modal box holds the calling thread until it is closed, and only then does an exiting
        ' ID quit.
        MsgBox(ERRMSG, BTN, ERRTITLE)
        If EXIT_F Then Quit(EMERGENCY_F)
    End Sub

    Private Shared Sub CheckDualBoot()
        ' GetProcessesByName includes this process, so UBound is 0 for a single instance and 1 or
        ' more once another process has the same name.
        If UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) > 0 Then
            RaiseErr(3)
        End If
    End Sub

End Class
