<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Dim ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
        Dim ContextMenuStrip3 As System.Windows.Forms.ContextMenuStrip
        Dim ContextMenuStrip4 As System.Windows.Forms.ContextMenuStrip
        Dim ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
        Me.MENU_ENABLE = New System.Windows.Forms.ToolStripMenuItem
        Me.MENU_CONFIG = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.AboutBC = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.Menu_END = New System.Windows.Forms.ToolStripMenuItem
        Me.Menu_IPList_CUT = New System.Windows.Forms.ToolStripMenuItem
        Me.Menu_IPList_COPY = New System.Windows.Forms.ToolStripMenuItem
        Me.Menu_IPList_PASTE = New System.Windows.Forms.ToolStripMenuItem
        Me.MENU_CHList_COPY = New System.Windows.Forms.ToolStripMenuItem
        Me.Menu_CHList_CUT = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator
        Me.Menu_CHList_DELETE = New System.Windows.Forms.ToolStripMenuItem
        Me.Menu_PORTList_COPY = New System.Windows.Forms.ToolStripMenuItem
        Me.Menu_PORTList_CUT = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator
        Me.Menu_PORTList_DELETE = New System.Windows.Forms.ToolStripMenuItem
        Me.NotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Label1 = New System.Windows.Forms.Label
        Me.NUM_ADDRMAX = New System.Windows.Forms.NumericUpDown
        Me.LABEL_TITLE = New System.Windows.Forms.Label
        Me.CHECK_REALTIME = New System.Windows.Forms.CheckBox
        Me.BTN_DELCH = New System.Windows.Forms.Button
        Me.BTN_ADDCH = New System.Windows.Forms.Button
        Me.TXT_CHANNEL = New System.Windows.Forms.TextBox
        Me.List_CHANNEL = New System.Windows.Forms.ListBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.INFO = New System.Windows.Forms.Label
        Me.BTN_SAVE = New System.Windows.Forms.Button
        Me.TabMenu = New System.Windows.Forms.TabControl
        Me.Tab_Channel = New System.Windows.Forms.TabPage
        Me.Tab_IPAddress = New System.Windows.Forms.TabPage
        Me.ListView_IP = New System.Windows.Forms.ListView
        Me.CH_NAME = New System.Windows.Forms.ColumnHeader
        Me.CH_IP = New System.Windows.Forms.ColumnHeader
        Me.TXT_IP = New System.Windows.Forms.TextBox
        Me.BTN_IP_DEL = New System.Windows.Forms.Button
        Me.BTN_IP_ADD = New System.Windows.Forms.Button
        Me.Tab_Ports = New System.Windows.Forms.TabPage
        Me.CB_UPnP = New System.Windows.Forms.CheckBox
        Me.NUM_PORT1 = New System.Windows.Forms.NumericUpDown
        Me.BTN_PORT_DEL = New System.Windows.Forms.Button
        Me.BTN_PORT_ADD = New System.Windows.Forms.Button
        Me.List_PORT = New System.Windows.Forms.ListBox
        Me.Tab_OTHER = New System.Windows.Forms.TabPage
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Tab_IRC = New System.Windows.Forms.TabPage
        Me.CB_USEIRC = New System.Windows.Forms.CheckBox
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.CB_ShowJoin = New System.Windows.Forms.CheckBox
        Me.CB_IRC_ANNOUNCE = New System.Windows.Forms.CheckBox
        Me.IRC_LOCALPORT = New System.Windows.Forms.NumericUpDown
        Me.Label5 = New System.Windows.Forms.Label
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.IRC_SERVER_PORT = New System.Windows.Forms.NumericUpDown
        Me.Label4 = New System.Windows.Forms.Label
        Me.LIST_IRC_SERVER = New System.Windows.Forms.ComboBox
        Me.Watcher = New System.Windows.Forms.Timer(Me.components)
        Me.IconAnimator = New System.Windows.Forms.Timer(Me.components)
        ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        ContextMenuStrip3 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        ContextMenuStrip4 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        ContextMenuStrip2.SuspendLayout()
        ContextMenuStrip3.SuspendLayout()
        ContextMenuStrip4.SuspendLayout()
        ContextMenuStrip1.SuspendLayout()
        CType(Me.NUM_ADDRMAX, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.TabMenu.SuspendLayout()
        Me.Tab_Channel.SuspendLayout()
        Me.Tab_IPAddress.SuspendLayout()
        Me.Tab_Ports.SuspendLayout()
        CType(Me.NUM_PORT1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tab_OTHER.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.Tab_IRC.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        CType(Me.IRC_LOCALPORT, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox6.SuspendLayout()
        CType(Me.IRC_SERVER_PORT, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ContextMenuStrip2
        '
        ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MENU_ENABLE, Me.MENU_CONFIG, Me.ToolStripSeparator1, Me.AboutBC, Me.ToolStripMenuItem2, Me.Menu_END})
        ContextMenuStrip2.Name = "ContextMenu"
        ContextMenuStrip2.Size = New System.Drawing.Size(181, 126)
        '
        'MENU_ENABLE
        '
        Me.MENU_ENABLE.Checked = True
        Me.MENU_ENABLE.CheckState = System.Windows.Forms.CheckState.Checked
        Me.MENU_ENABLE.Enabled = False
        Me.MENU_ENABLE.Name = "MENU_ENABLE"
        Me.MENU_ENABLE.Size = New System.Drawing.Size(180, 22)
        Me.MENU_ENABLE.Text = "有効(&E)"
        '
        'MENU_CONFIG
        '
        Me.MENU_CONFIG.Name = "MENU_CONFIG"
        Me.MENU_CONFIG.Size = New System.Drawing.Size(180, 22)
        Me.MENU_CONFIG.Text = "設定(&S)"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(177, 6)
        '
        'AboutBC
        '
        Me.AboutBC.Name = "AboutBC"
        Me.AboutBC.Size = New System.Drawing.Size(180, 22)
        Me.AboutBC.Text = "BattleCraftについて(&A)"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(177, 6)
        '
        'Menu_END
        '
        Me.Menu_END.Name = "Menu_END"
        Me.Menu_END.Size = New System.Drawing.Size(180, 22)
        Me.Menu_END.Text = "終了(&X)"
        '
        'ContextMenuStrip3
        '
        ContextMenuStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_IPList_CUT, Me.Menu_IPList_COPY, Me.Menu_IPList_PASTE})
        ContextMenuStrip3.Name = "ContextMenu"
        ContextMenuStrip3.Size = New System.Drawing.Size(166, 70)
        '
        'Menu_IPList_CUT
        '
        Me.Menu_IPList_CUT.Name = "Menu_IPList_CUT"
        Me.Menu_IPList_CUT.ShortcutKeyDisplayString = "Ctrl+X"
        Me.Menu_IPList_CUT.Size = New System.Drawing.Size(165, 22)
        Me.Menu_IPList_CUT.Text = "切り取り(&X)"
        '
        'Menu_IPList_COPY
        '
        Me.Menu_IPList_COPY.Name = "Menu_IPList_COPY"
        Me.Menu_IPList_COPY.ShortcutKeyDisplayString = "Ctrl+C"
        Me.Menu_IPList_COPY.Size = New System.Drawing.Size(165, 22)
        Me.Menu_IPList_COPY.Text = "コピー(&C)"
        '
        'Menu_IPList_PASTE
        '
        Me.Menu_IPList_PASTE.Name = "Menu_IPList_PASTE"
        Me.Menu_IPList_PASTE.ShortcutKeyDisplayString = "Ctrl+V"
        Me.Menu_IPList_PASTE.Size = New System.Drawing.Size(165, 22)
        Me.Menu_IPList_PASTE.Text = "貼り付け(&P)"
        '
        'ContextMenuStrip4
        '
        ContextMenuStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MENU_CHList_COPY, Me.Menu_CHList_CUT, Me.ToolStripMenuItem5, Me.Menu_CHList_DELETE})
        ContextMenuStrip4.Name = "ContextMenu"
        ContextMenuStrip4.Size = New System.Drawing.Size(163, 76)
        '
        'MENU_CHList_COPY
        '
        Me.MENU_CHList_COPY.Name = "MENU_CHList_COPY"
        Me.MENU_CHList_COPY.ShortcutKeyDisplayString = "Ctrl+C"
        Me.MENU_CHList_COPY.Size = New System.Drawing.Size(162, 22)
        Me.MENU_CHList_COPY.Text = "コピー(&C)"
        '
        'Menu_CHList_CUT
        '
        Me.Menu_CHList_CUT.Name = "Menu_CHList_CUT"
        Me.Menu_CHList_CUT.ShortcutKeyDisplayString = "Ctrl+X"
        Me.Menu_CHList_CUT.Size = New System.Drawing.Size(162, 22)
        Me.Menu_CHList_CUT.Text = "切り取り(&X)"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(159, 6)
        '
        'Menu_CHList_DELETE
        '
        Me.Menu_CHList_DELETE.Name = "Menu_CHList_DELETE"
        Me.Menu_CHList_DELETE.ShortcutKeyDisplayString = "Delete"
        Me.Menu_CHList_DELETE.Size = New System.Drawing.Size(162, 22)
        Me.Menu_CHList_DELETE.Text = "削除(&D)"
        '
        'ContextMenuStrip1
        '
        ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_PORTList_COPY, Me.Menu_PORTList_CUT, Me.ToolStripMenuItem6, Me.Menu_PORTList_DELETE})
        ContextMenuStrip1.Name = "ContextMenu"
        ContextMenuStrip1.Size = New System.Drawing.Size(163, 76)
        '
        'Menu_PORTList_COPY
        '
        Me.Menu_PORTList_COPY.Name = "Menu_PORTList_COPY"
        Me.Menu_PORTList_COPY.ShortcutKeyDisplayString = "Ctrl+C"
        Me.Menu_PORTList_COPY.Size = New System.Drawing.Size(162, 22)
        Me.Menu_PORTList_COPY.Text = "コピー(&C)"
        '
        'Menu_PORTList_CUT
        '
        Me.Menu_PORTList_CUT.Name = "Menu_PORTList_CUT"
        Me.Menu_PORTList_CUT.ShortcutKeyDisplayString = "Ctrl+X"
        Me.Menu_PORTList_CUT.Size = New System.Drawing.Size(162, 22)
        Me.Menu_PORTList_CUT.Text = "切り取り(&X)"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(159, 6)
        '
        'Menu_PORTList_DELETE
        '
        Me.Menu_PORTList_DELETE.Name = "Menu_PORTList_DELETE"
        Me.Menu_PORTList_DELETE.ShortcutKeyDisplayString = "Delete"
        Me.Menu_PORTList_DELETE.Size = New System.Drawing.Size(162, 22)
        Me.Menu_PORTList_DELETE.Text = "削除(&D)"
        '
        'NotifyIcon
        '
        Me.NotifyIcon.ContextMenuStrip = ContextMenuStrip2
        Me.NotifyIcon.Text = "TITLE"
        Me.NotifyIcon.Visible = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(19, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(140, 12)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "登録するIPアドレスの最大数"
        '
        'NUM_ADDRMAX
        '
        Me.NUM_ADDRMAX.Location = New System.Drawing.Point(165, 6)
        Me.NUM_ADDRMAX.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NUM_ADDRMAX.Name = "NUM_ADDRMAX"
        Me.NUM_ADDRMAX.Size = New System.Drawing.Size(55, 19)
        Me.NUM_ADDRMAX.TabIndex = 2
        Me.NUM_ADDRMAX.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.NUM_ADDRMAX.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LABEL_TITLE
        '
        Me.LABEL_TITLE.Location = New System.Drawing.Point(2, 0)
        Me.LABEL_TITLE.Name = "LABEL_TITLE"
        Me.LABEL_TITLE.Size = New System.Drawing.Size(233, 149)
        Me.LABEL_TITLE.TabIndex = 3
        Me.LABEL_TITLE.Text = "Label2"
        Me.LABEL_TITLE.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CHECK_REALTIME
        '
        Me.CHECK_REALTIME.AutoSize = True
        Me.CHECK_REALTIME.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CHECK_REALTIME.Location = New System.Drawing.Point(67, 18)
        Me.CHECK_REALTIME.Name = "CHECK_REALTIME"
        Me.CHECK_REALTIME.Size = New System.Drawing.Size(101, 16)
        Me.CHECK_REALTIME.TabIndex = 4
        Me.CHECK_REALTIME.Text = "リアルタイム検索"
        Me.CHECK_REALTIME.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CHECK_REALTIME.UseVisualStyleBackColor = True
        '
        'BTN_DELCH
        '
        Me.BTN_DELCH.Location = New System.Drawing.Point(119, 177)
        Me.BTN_DELCH.Name = "BTN_DELCH"
        Me.BTN_DELCH.Size = New System.Drawing.Size(119, 20)
        Me.BTN_DELCH.TabIndex = 3
        Me.BTN_DELCH.Text = "削除(Del)"
        Me.BTN_DELCH.UseVisualStyleBackColor = True
        '
        'BTN_ADDCH
        '
        Me.BTN_ADDCH.Location = New System.Drawing.Point(0, 177)
        Me.BTN_ADDCH.Name = "BTN_ADDCH"
        Me.BTN_ADDCH.Size = New System.Drawing.Size(119, 20)
        Me.BTN_ADDCH.TabIndex = 2
        Me.BTN_ADDCH.Text = "追加(Enter)"
        Me.BTN_ADDCH.UseVisualStyleBackColor = True
        '
        'TXT_CHANNEL
        '
        Me.TXT_CHANNEL.Location = New System.Drawing.Point(0, 154)
        Me.TXT_CHANNEL.Name = "TXT_CHANNEL"
        Me.TXT_CHANNEL.Size = New System.Drawing.Size(238, 19)
        Me.TXT_CHANNEL.TabIndex = 1
        '
        'List_CHANNEL
        '
        Me.List_CHANNEL.ContextMenuStrip = ContextMenuStrip4
        Me.List_CHANNEL.FormattingEnabled = True
        Me.List_CHANNEL.ItemHeight = 12
        Me.List_CHANNEL.Location = New System.Drawing.Point(0, 0)
        Me.List_CHANNEL.Name = "List_CHANNEL"
        Me.List_CHANNEL.ScrollAlwaysVisible = True
        Me.List_CHANNEL.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.List_CHANNEL.Size = New System.Drawing.Size(238, 148)
        Me.List_CHANNEL.Sorted = True
        Me.List_CHANNEL.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.INFO)
        Me.GroupBox2.Location = New System.Drawing.Point(259, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(204, 222)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "説明"
        '
        'INFO
        '
        Me.INFO.Location = New System.Drawing.Point(4, 15)
        Me.INFO.Name = "INFO"
        Me.INFO.Size = New System.Drawing.Size(194, 203)
        Me.INFO.TabIndex = 0
        Me.INFO.Text = "各項目をクリックすると、ここに説明が表示されます。また、設定は即座に反映され、このウィンドウを閉じた時保存されます。"
        '
        'BTN_SAVE
        '
        Me.BTN_SAVE.Enabled = False
        Me.BTN_SAVE.Location = New System.Drawing.Point(4, 236)
        Me.BTN_SAVE.Name = "BTN_SAVE"
        Me.BTN_SAVE.Size = New System.Drawing.Size(459, 61)
        Me.BTN_SAVE.TabIndex = 7
        Me.BTN_SAVE.Text = "設定を保存"
        Me.BTN_SAVE.UseVisualStyleBackColor = True
        '
        'TabMenu
        '
        Me.TabMenu.Controls.Add(Me.Tab_Channel)
        Me.TabMenu.Controls.Add(Me.Tab_IPAddress)
        Me.TabMenu.Controls.Add(Me.Tab_Ports)
        Me.TabMenu.Controls.Add(Me.Tab_OTHER)
        Me.TabMenu.Controls.Add(Me.Tab_IRC)
        Me.TabMenu.Location = New System.Drawing.Point(4, 12)
        Me.TabMenu.Name = "TabMenu"
        Me.TabMenu.SelectedIndex = 0
        Me.TabMenu.Size = New System.Drawing.Size(249, 222)
        Me.TabMenu.TabIndex = 8
        '
        'Tab_Channel
        '
        Me.Tab_Channel.Controls.Add(Me.BTN_DELCH)
        Me.Tab_Channel.Controls.Add(Me.List_CHANNEL)
        Me.Tab_Channel.Controls.Add(Me.TXT_CHANNEL)
        Me.Tab_Channel.Controls.Add(Me.BTN_ADDCH)
        Me.Tab_Channel.Location = New System.Drawing.Point(4, 21)
        Me.Tab_Channel.Name = "Tab_Channel"
        Me.Tab_Channel.Padding = New System.Windows.Forms.Padding(3)
        Me.Tab_Channel.Size = New System.Drawing.Size(241, 197)
        Me.Tab_Channel.TabIndex = 0
        Me.Tab_Channel.Text = "チャンネル"
        Me.Tab_Channel.UseVisualStyleBackColor = True
        '
        'Tab_IPAddress
        '
        Me.Tab_IPAddress.Controls.Add(Me.ListView_IP)
        Me.Tab_IPAddress.Controls.Add(Me.Label1)
        Me.Tab_IPAddress.Controls.Add(Me.NUM_ADDRMAX)
        Me.Tab_IPAddress.Controls.Add(Me.TXT_IP)
        Me.Tab_IPAddress.Controls.Add(Me.BTN_IP_DEL)
        Me.Tab_IPAddress.Controls.Add(Me.BTN_IP_ADD)
        Me.Tab_IPAddress.Location = New System.Drawing.Point(4, 21)
        Me.Tab_IPAddress.Name = "Tab_IPAddress"
        Me.Tab_IPAddress.Padding = New System.Windows.Forms.Padding(3)
        Me.Tab_IPAddress.Size = New System.Drawing.Size(241, 197)
        Me.Tab_IPAddress.TabIndex = 1
        Me.Tab_IPAddress.Text = "IPアドレス"
        Me.Tab_IPAddress.UseVisualStyleBackColor = True
        '
        'ListView_IP
        '
        Me.ListView_IP.ContextMenuStrip = ContextMenuStrip3
        Me.ListView_IP.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CH_NAME, Me.CH_IP})
        Me.ListView_IP.FullRowSelect = True
        Me.ListView_IP.GridLines = True
        Me.ListView_IP.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListView_IP.LabelWrap = False
        Me.ListView_IP.Location = New System.Drawing.Point(1, 37)
        Me.ListView_IP.Name = "ListView_IP"
        Me.ListView_IP.Size = New System.Drawing.Size(237, 111)
        Me.ListView_IP.TabIndex = 9
        Me.ListView_IP.UseCompatibleStateImageBehavior = False
        Me.ListView_IP.View = System.Windows.Forms.View.Details
        '
        'CH_NAME
        '
        Me.CH_NAME.Text = "名前"
        Me.CH_NAME.Width = 114
        '
        'CH_IP
        '
        Me.CH_IP.Text = "IP"
        Me.CH_IP.Width = 98
        '
        'TXT_IP
        '
        Me.TXT_IP.Location = New System.Drawing.Point(0, 154)
        Me.TXT_IP.Name = "TXT_IP"
        Me.TXT_IP.Size = New System.Drawing.Size(238, 19)
        Me.TXT_IP.TabIndex = 8
        '
        'BTN_IP_DEL
        '
        Me.BTN_IP_DEL.Location = New System.Drawing.Point(119, 177)
        Me.BTN_IP_DEL.Name = "BTN_IP_DEL"
        Me.BTN_IP_DEL.Size = New System.Drawing.Size(119, 20)
        Me.BTN_IP_DEL.TabIndex = 7
        Me.BTN_IP_DEL.Text = "削除(Del)"
        Me.BTN_IP_DEL.UseVisualStyleBackColor = True
        '
        'BTN_IP_ADD
        '
        Me.BTN_IP_ADD.Location = New System.Drawing.Point(0, 177)
        Me.BTN_IP_ADD.Name = "BTN_IP_ADD"
        Me.BTN_IP_ADD.Size = New System.Drawing.Size(119, 20)
        Me.BTN_IP_ADD.TabIndex = 6
        Me.BTN_IP_ADD.Text = "追加(Enter)"
        Me.BTN_IP_ADD.UseVisualStyleBackColor = True
        '
        'Tab_Ports
        '
        Me.Tab_Ports.Controls.Add(Me.CB_UPnP)
        Me.Tab_Ports.Controls.Add(Me.NUM_PORT1)
        Me.Tab_Ports.Controls.Add(Me.BTN_PORT_DEL)
        Me.Tab_Ports.Controls.Add(Me.BTN_PORT_ADD)
        Me.Tab_Ports.Controls.Add(Me.List_PORT)
        Me.Tab_Ports.Location = New System.Drawing.Point(4, 21)
        Me.Tab_Ports.Name = "Tab_Ports"
        Me.Tab_Ports.Size = New System.Drawing.Size(241, 197)
        Me.Tab_Ports.TabIndex = 4
        Me.Tab_Ports.Text = "ポート"
        Me.Tab_Ports.UseVisualStyleBackColor = True
        '
        'CB_UPnP
        '
        Me.CB_UPnP.AutoSize = True
        Me.CB_UPnP.Location = New System.Drawing.Point(4, 3)
        Me.CB_UPnP.Name = "CB_UPnP"
        Me.CB_UPnP.Size = New System.Drawing.Size(85, 16)
        Me.CB_UPnP.TabIndex = 13
        Me.CB_UPnP.Text = "ポートを開放"
        Me.CB_UPnP.UseVisualStyleBackColor = True
        '
        'NUM_PORT1
        '
        Me.NUM_PORT1.Location = New System.Drawing.Point(0, 154)
        Me.NUM_PORT1.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.NUM_PORT1.Name = "NUM_PORT1"
        Me.NUM_PORT1.Size = New System.Drawing.Size(89, 19)
        Me.NUM_PORT1.TabIndex = 12
        Me.NUM_PORT1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'BTN_PORT_DEL
        '
        Me.BTN_PORT_DEL.Location = New System.Drawing.Point(119, 177)
        Me.BTN_PORT_DEL.Name = "BTN_PORT_DEL"
        Me.BTN_PORT_DEL.Size = New System.Drawing.Size(119, 20)
        Me.BTN_PORT_DEL.TabIndex = 11
        Me.BTN_PORT_DEL.Text = "削除(Del)"
        Me.BTN_PORT_DEL.UseVisualStyleBackColor = True
        '
        'BTN_PORT_ADD
        '
        Me.BTN_PORT_ADD.Location = New System.Drawing.Point(0, 177)
        Me.BTN_PORT_ADD.Name = "BTN_PORT_ADD"
        Me.BTN_PORT_ADD.Size = New System.Drawing.Size(119, 20)
        Me.BTN_PORT_ADD.TabIndex = 10
        Me.BTN_PORT_ADD.Text = "追加(Enter)"
        Me.BTN_PORT_ADD.UseVisualStyleBackColor = True
        '
        'List_PORT
        '
        Me.List_PORT.ContextMenuStrip = ContextMenuStrip1
        Me.List_PORT.FormattingEnabled = True
        Me.List_PORT.ItemHeight = 12
        Me.List_PORT.Location = New System.Drawing.Point(0, 24)
        Me.List_PORT.Name = "List_PORT"
        Me.List_PORT.ScrollAlwaysVisible = True
        Me.List_PORT.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.List_PORT.Size = New System.Drawing.Size(238, 124)
        Me.List_PORT.TabIndex = 9
        '
        'Tab_OTHER
        '
        Me.Tab_OTHER.Controls.Add(Me.GroupBox3)
        Me.Tab_OTHER.Controls.Add(Me.LABEL_TITLE)
        Me.Tab_OTHER.Location = New System.Drawing.Point(4, 21)
        Me.Tab_OTHER.Name = "Tab_OTHER"
        Me.Tab_OTHER.Size = New System.Drawing.Size(241, 197)
        Me.Tab_OTHER.TabIndex = 3
        Me.Tab_OTHER.Text = "その他"
        Me.Tab_OTHER.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.CHECK_REALTIME)
        Me.GroupBox3.Location = New System.Drawing.Point(5, 152)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(230, 42)
        Me.GroupBox3.TabIndex = 8
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Warcraft 3"
        '
        'Tab_IRC
        '
        Me.Tab_IRC.Controls.Add(Me.CB_USEIRC)
        Me.Tab_IRC.Controls.Add(Me.GroupBox7)
        Me.Tab_IRC.Controls.Add(Me.GroupBox6)
        Me.Tab_IRC.Location = New System.Drawing.Point(4, 21)
        Me.Tab_IRC.Name = "Tab_IRC"
        Me.Tab_IRC.Size = New System.Drawing.Size(241, 197)
        Me.Tab_IRC.TabIndex = 6
        Me.Tab_IRC.Text = "IRC"
        Me.Tab_IRC.UseVisualStyleBackColor = True
        '
        'CB_USEIRC
        '
        Me.CB_USEIRC.AutoSize = True
        Me.CB_USEIRC.Location = New System.Drawing.Point(4, 6)
        Me.CB_USEIRC.Name = "CB_USEIRC"
        Me.CB_USEIRC.Size = New System.Drawing.Size(95, 16)
        Me.CB_USEIRC.TabIndex = 6
        Me.CB_USEIRC.Text = "プロキシを利用"
        Me.CB_USEIRC.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.CB_ShowJoin)
        Me.GroupBox7.Controls.Add(Me.CB_IRC_ANNOUNCE)
        Me.GroupBox7.Controls.Add(Me.IRC_LOCALPORT)
        Me.GroupBox7.Controls.Add(Me.Label5)
        Me.GroupBox7.Location = New System.Drawing.Point(3, 94)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(235, 100)
        Me.GroupBox7.TabIndex = 5
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "IRCクライアント"
        '
        'CB_ShowJoin
        '
        Me.CB_ShowJoin.AutoSize = True
        Me.CB_ShowJoin.Checked = True
        Me.CB_ShowJoin.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CB_ShowJoin.Location = New System.Drawing.Point(56, 76)
        Me.CB_ShowJoin.Name = "CB_ShowJoin"
        Me.CB_ShowJoin.Size = New System.Drawing.Size(103, 16)
        Me.CB_ShowJoin.TabIndex = 7
        Me.CB_ShowJoin.Text = "Join情報を表示"
        Me.CB_ShowJoin.UseVisualStyleBackColor = True
        '
        'CB_IRC_ANNOUNCE
        '
        Me.CB_IRC_ANNOUNCE.AutoSize = True
        Me.CB_IRC_ANNOUNCE.Checked = True
        Me.CB_IRC_ANNOUNCE.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CB_IRC_ANNOUNCE.Location = New System.Drawing.Point(56, 54)
        Me.CB_IRC_ANNOUNCE.Name = "CB_IRC_ANNOUNCE"
        Me.CB_IRC_ANNOUNCE.Size = New System.Drawing.Size(144, 16)
        Me.CB_IRC_ANNOUNCE.TabIndex = 6
        Me.CB_IRC_ANNOUNCE.Text = "ゲーム作成を全体に公開"
        Me.CB_IRC_ANNOUNCE.UseVisualStyleBackColor = True
        '
        'IRC_LOCALPORT
        '
        Me.IRC_LOCALPORT.Location = New System.Drawing.Point(78, 18)
        Me.IRC_LOCALPORT.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.IRC_LOCALPORT.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.IRC_LOCALPORT.Name = "IRC_LOCALPORT"
        Me.IRC_LOCALPORT.Size = New System.Drawing.Size(80, 19)
        Me.IRC_LOCALPORT.TabIndex = 5
        Me.IRC_LOCALPORT.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.IRC_LOCALPORT.Value = New Decimal(New Integer() {6666, 0, 0, 0})
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 20)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(59, 12)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "待機ポート:"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Label3)
        Me.GroupBox6.Controls.Add(Me.IRC_SERVER_PORT)
        Me.GroupBox6.Controls.Add(Me.Label4)
        Me.GroupBox6.Controls.Add(Me.LIST_IRC_SERVER)
        Me.GroupBox6.Location = New System.Drawing.Point(3, 25)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(235, 63)
        Me.GroupBox6.TabIndex = 4
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "サーバー"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(4, 21)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(46, 12)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "ホスト名:"
        '
        'IRC_SERVER_PORT
        '
        Me.IRC_SERVER_PORT.Location = New System.Drawing.Point(56, 42)
        Me.IRC_SERVER_PORT.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.IRC_SERVER_PORT.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.IRC_SERVER_PORT.Name = "IRC_SERVER_PORT"
        Me.IRC_SERVER_PORT.Size = New System.Drawing.Size(80, 19)
        Me.IRC_SERVER_PORT.TabIndex = 3
        Me.IRC_SERVER_PORT.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.IRC_SERVER_PORT.Value = New Decimal(New Integer() {6667, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 44)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(35, 12)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "ポート:"
        '
        'LIST_IRC_SERVER
        '
        Me.LIST_IRC_SERVER.FormattingEnabled = True
        Me.LIST_IRC_SERVER.Items.AddRange(New Object() {"irc.nara.wide.ad.jp (IRCnet)", "irc.tokyo.wide.ad.jp (IRCnet)", "irc.fujisawa.wide.ad.jp (IRCnet)", "irc.huie.hokudai.ac.jp (IRCnet)", "irc.media.kyoto-u.ac.jp (IRCnet)", "-", "irc.friend-chat.jp (Friend Chat)", "irc.tri6.net (Friend Chat)", "irc.2ch.net (IRC@2ch)", "irc.reicha.net (ReichaNet)", "irc.cre.ne.jp (irc.cre.jp)", "irc.cokage.ne.jp (irc.cre.jp)", "irc.trpg.net (irc.cre.jp)", "-", "irc.freenode.net (freenode)", "irc.efnet.net (EFnet)", "us.undernet.org (Undernet)", "eu.undernet.org (Undernet)", "irc.quakenet.org (QuakeNet)", "irc.mozilla.org (Mozilla)", "chat1.ustream.tv (Ustream)"})
        Me.LIST_IRC_SERVER.Location = New System.Drawing.Point(56, 18)
        Me.LIST_IRC_SERVER.Name = "LIST_IRC_SERVER"
        Me.LIST_IRC_SERVER.Size = New System.Drawing.Size(175, 20)
        Me.LIST_IRC_SERVER.TabIndex = 1
        Me.LIST_IRC_SERVER.Text = "irc.tokyo.wide.ad.jp (IRCnet)"
        '
        'Watcher
        '
        Me.Watcher.Enabled = True
        Me.Watcher.Interval = 30000
        Me.Watcher.Tag = "0"
        '
        'IconAnimator
        '
        Me.IconAnimator.Enabled = True
        Me.IconAnimator.Interval = 300
        Me.IconAnimator.Tag = "0"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(469, 302)
        Me.Controls.Add(Me.TabMenu)
        Me.Controls.Add(Me.BTN_SAVE)
        Me.Controls.Add(Me.GroupBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MainForm"
        Me.ShowInTaskbar = False
        Me.Text = "Form1"
        ContextMenuStrip2.ResumeLayout(False)
        ContextMenuStrip3.ResumeLayout(False)
        ContextMenuStrip4.ResumeLayout(False)
        ContextMenuStrip1.ResumeLayout(False)
        CType(Me.NUM_ADDRMAX, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.TabMenu.ResumeLayout(False)
        Me.Tab_Channel.ResumeLayout(False)
        Me.Tab_Channel.PerformLayout()
        Me.Tab_IPAddress.ResumeLayout(False)
        Me.Tab_IPAddress.PerformLayout()
        Me.Tab_Ports.ResumeLayout(False)
        Me.Tab_Ports.PerformLayout()
        CType(Me.NUM_PORT1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tab_OTHER.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.Tab_IRC.ResumeLayout(False)
        Me.Tab_IRC.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        CType(Me.IRC_LOCALPORT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        CType(Me.IRC_SERVER_PORT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents NotifyIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NUM_ADDRMAX As System.Windows.Forms.NumericUpDown
    Friend WithEvents LABEL_TITLE As System.Windows.Forms.Label
    Friend WithEvents CHECK_REALTIME As System.Windows.Forms.CheckBox
    Friend WithEvents BTN_DELCH As System.Windows.Forms.Button
    Friend WithEvents BTN_ADDCH As System.Windows.Forms.Button
    Friend WithEvents TXT_CHANNEL As System.Windows.Forms.TextBox
    Friend WithEvents List_CHANNEL As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents INFO As System.Windows.Forms.Label
    Friend WithEvents BTN_SAVE As System.Windows.Forms.Button
    Friend WithEvents TabMenu As System.Windows.Forms.TabControl
    Friend WithEvents Tab_Channel As System.Windows.Forms.TabPage
    Friend WithEvents Tab_IPAddress As System.Windows.Forms.TabPage
    Friend WithEvents BTN_IP_DEL As System.Windows.Forms.Button
    Friend WithEvents BTN_IP_ADD As System.Windows.Forms.Button
    Friend WithEvents Tab_OTHER As System.Windows.Forms.TabPage
    Friend WithEvents Tab_Ports As System.Windows.Forms.TabPage
    Friend WithEvents BTN_PORT_DEL As System.Windows.Forms.Button
    Friend WithEvents BTN_PORT_ADD As System.Windows.Forms.Button
    Friend WithEvents List_PORT As System.Windows.Forms.ListBox
    Friend WithEvents TXT_IP As System.Windows.Forms.TextBox
    Friend WithEvents NUM_PORT1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents MENU_ENABLE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MENU_CONFIG As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Menu_END As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Menu_IPList_COPY As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MENU_CHList_COPY As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_CHList_DELETE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_PORTList_COPY As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_PORTList_DELETE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_IPList_PASTE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_IPList_CUT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_CHList_CUT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_PORTList_CUT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Tab_IRC As System.Windows.Forms.TabPage
    Friend WithEvents LIST_IRC_SERVER As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents IRC_SERVER_PORT As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents CB_ShowJoin As System.Windows.Forms.CheckBox
    Friend WithEvents CB_IRC_ANNOUNCE As System.Windows.Forms.CheckBox
    Friend WithEvents IRC_LOCALPORT As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CB_USEIRC As System.Windows.Forms.CheckBox
    Friend WithEvents Watcher As System.Windows.Forms.Timer
    Friend WithEvents CB_UPnP As System.Windows.Forms.CheckBox
    Friend WithEvents IconAnimator As System.Windows.Forms.Timer
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutBC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListView_IP As System.Windows.Forms.ListView
    Friend WithEvents CH_NAME As System.Windows.Forms.ColumnHeader
    Friend WithEvents CH_IP As System.Windows.Forms.ColumnHeader

End Class
