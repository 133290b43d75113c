<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Credit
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
        Me.PICTURE = New System.Windows.Forms.PictureBox
        Me.LABEL_VERSION = New System.Windows.Forms.Label
        CType(Me.PICTURE, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PICTURE
        '
        Me.PICTURE.Image = Global.BattleCraft.My.Resources.Resources.BattleCraft
        Me.PICTURE.Location = New System.Drawing.Point(12, 12)
        Me.PICTURE.Name = "PICTURE"
        Me.PICTURE.Size = New System.Drawing.Size(260, 100)
        Me.PICTURE.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PICTURE.TabIndex = 0
        Me.PICTURE.TabStop = False
        '
        'LABEL_VERSION
        '
        Me.LABEL_VERSION.Location = New System.Drawing.Point(12, 120)
        Me.LABEL_VERSION.Name = "LABEL_VERSION"
        Me.LABEL_VERSION.Size = New System.Drawing.Size(260, 60)
        Me.LABEL_VERSION.TabIndex = 1
        Me.LABEL_VERSION.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Credit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 192)
        Me.Controls.Add(Me.PICTURE)
        Me.Controls.Add(Me.LABEL_VERSION)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Credit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Credit"
        CType(Me.PICTURE, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PICTURE As System.Windows.Forms.PictureBox
    Friend WithEvents LABEL_VERSION As System.Windows.Forms.Label
End Class
