<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CtrlLogTypeEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CheckLogSystem = New System.Windows.Forms.CheckBox
        Me.CheckLogCard = New System.Windows.Forms.CheckBox
        Me.CheckLogDoor = New System.Windows.Forms.CheckBox
        Me.CheckLogKey = New System.Windows.Forms.CheckBox
        Me.CheckLogOther = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'CheckLogSystem
        '
        Me.CheckLogSystem.AutoSize = True
        Me.CheckLogSystem.Location = New System.Drawing.Point(3, 3)
        Me.CheckLogSystem.Name = "CheckLogSystem"
        Me.CheckLogSystem.Size = New System.Drawing.Size(62, 16)
        Me.CheckLogSystem.TabIndex = 0
        Me.CheckLogSystem.Text = "システム"
        Me.CheckLogSystem.UseVisualStyleBackColor = True
        '
        'CheckLogCard
        '
        Me.CheckLogCard.AutoSize = True
        Me.CheckLogCard.Location = New System.Drawing.Point(3, 25)
        Me.CheckLogCard.Name = "CheckLogCard"
        Me.CheckLogCard.Size = New System.Drawing.Size(52, 16)
        Me.CheckLogCard.TabIndex = 1
        Me.CheckLogCard.Text = "カード"
        Me.CheckLogCard.UseVisualStyleBackColor = True
        '
        'CheckLogDoor
        '
        Me.CheckLogDoor.AutoSize = True
        Me.CheckLogDoor.Location = New System.Drawing.Point(3, 69)
        Me.CheckLogDoor.Name = "CheckLogDoor"
        Me.CheckLogDoor.Size = New System.Drawing.Size(36, 16)
        Me.CheckLogDoor.TabIndex = 2
        Me.CheckLogDoor.Text = "扉"
        Me.CheckLogDoor.UseVisualStyleBackColor = True
        '
        'CheckLogKey
        '
        Me.CheckLogKey.AutoSize = True
        Me.CheckLogKey.Location = New System.Drawing.Point(3, 47)
        Me.CheckLogKey.Name = "CheckLogKey"
        Me.CheckLogKey.Size = New System.Drawing.Size(36, 16)
        Me.CheckLogKey.TabIndex = 3
        Me.CheckLogKey.Text = "鍵"
        Me.CheckLogKey.UseVisualStyleBackColor = True
        '
        'CheckLogOther
        '
        Me.CheckLogOther.AutoSize = True
        Me.CheckLogOther.Location = New System.Drawing.Point(3, 91)
        Me.CheckLogOther.Name = "CheckLogOther"
        Me.CheckLogOther.Size = New System.Drawing.Size(55, 16)
        Me.CheckLogOther.TabIndex = 4
        Me.CheckLogOther.Text = "その他"
        Me.CheckLogOther.UseVisualStyleBackColor = True
        '
        'LogTypeEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CheckLogOther)
        Me.Controls.Add(Me.CheckLogKey)
        Me.Controls.Add(Me.CheckLogDoor)
        Me.Controls.Add(Me.CheckLogCard)
        Me.Controls.Add(Me.CheckLogSystem)
        Me.Name = "LogTypeEditor"
        Me.Size = New System.Drawing.Size(79, 118)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CheckLogSystem As System.Windows.Forms.CheckBox
    Friend WithEvents CheckLogCard As System.Windows.Forms.CheckBox
    Friend WithEvents CheckLogDoor As System.Windows.Forms.CheckBox
    Friend WithEvents CheckLogKey As System.Windows.Forms.CheckBox
    Friend WithEvents CheckLogOther As System.Windows.Forms.CheckBox

End Class
