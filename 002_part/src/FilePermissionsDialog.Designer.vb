Partial Public NotInheritable Class FilePermissionsDialog
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer = Nothing

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Private Sub InitializeComponent()
        Me.FileAttributeGroupOwner = New System.Windows.Forms.GroupBox()
        Me.checkOwnerX = New System.Windows.Forms.CheckBox()
        Me.checkOwnerW = New System.Windows.Forms.CheckBox()
        Me.checkOwnerR = New System.Windows.Forms.CheckBox()
        Me.FileAttributeGroupGroup = New System.Windows.Forms.GroupBox()
        Me.checkGroupX = New System.Windows.Forms.CheckBox()
        Me.checkGroupW = New System.Windows.Forms.CheckBox()
        Me.checkGroupR = New System.Windows.Forms.CheckBox()
        Me.FileAttributeGroupOther = New System.Windows.Forms.GroupBox()
        Me.checkOtherX = New System.Windows.Forms.CheckBox()
        Me.checkOtherW = New System.Windows.Forms.CheckBox()
        Me.checkOtherR = New System.Windows.Forms.CheckBox()
        Me.textPermissionNumber = New System.Windows.Forms.TextBox()
        Me.buttonAttributeOK = New System.Windows.Forms.Button()
        Me.buttonAttributeCancel = New System.Windows.Forms.Button()
        Me.labelNumericPermission = New System.Windows.Forms.Label()
        Me.textCurrentPermission = New System.Windows.Forms.TextBox()
        Me.labelCurrentPermission = New System.Windows.Forms.Label()
        Me.FileAttributeGroupOwner.SuspendLayout()
        Me.FileAttributeGroupGroup.SuspendLayout()
        Me.FileAttributeGroupOther.SuspendLayout()
        Me.SuspendLayout()
        '
        'FileAttributeGroupOwner
        '
        Me.FileAttributeGroupOwner.Controls.Add(Me.checkOwnerX)
        Me.FileAttributeGroupOwner.Controls.Add(Me.checkOwnerW)
        Me.FileAttributeGroupOwner.Controls.Add(Me.checkOwnerR)
        Me.FileAttributeGroupOwner.Location = New System.Drawing.Point(15, 15)
        Me.FileAttributeGroupOwner.Name = "FileAttributeGroupOwner"
        Me.FileAttributeGroupOwner.Size = New System.Drawing.Size(100, 90)
        Me.FileAttributeGroupOwner.TabIndex = 0
        Me.FileAttributeGroupOwner.TabStop = False
        Me.FileAttributeGroupOwner.Text = "所有者"
        '
        'checkOwnerX
        '
        Me.checkOwnerX.AutoSize = True
        Me.checkOwnerX.Location = New System.Drawing.Point(15, 60)
        Me.checkOwnerX.Name = "FileOwnerX"
        Me.checkOwnerX.Size = New System.Drawing.Size(48, 16)
        Me.checkOwnerX.TabIndex = 2
        Me.checkOwnerX.Text = "実行"
        Me.checkOwnerX.UseVisualStyleBackColor = True
        '
        'checkOwnerW
        '
        Me.checkOwnerW.AutoSize = True
        Me.checkOwnerW.Location = New System.Drawing.Point(15, 40)
        Me.checkOwnerW.Name = "FileOwnerW"
        Me.checkOwnerW.Size = New System.Drawing.Size(68, 16)
        Me.checkOwnerW.TabIndex = 1
        Me.checkOwnerW.Text = "書き込み"
        Me.checkOwnerW.UseVisualStyleBackColor = True
        '
        'checkOwnerR
        '
        Me.checkOwnerR.AutoSize = True
        Me.checkOwnerR.Location = New System.Drawing.Point(15, 20)
        Me.checkOwnerR.Name = "FileOwnerR"
        Me.checkOwnerR.Size = New System.Drawing.Size(68, 16)
        Me.checkOwnerR.TabIndex = 0
        Me.checkOwnerR.Text = "読み込み"
        Me.checkOwnerR.UseVisualStyleBackColor = True
        '
        'FileAttributeGroupGroup
        '
        Me.FileAttributeGroupGroup.Controls.Add(Me.checkGroupX)
        Me.FileAttributeGroupGroup.Controls.Add(Me.checkGroupW)
        Me.FileAttributeGroupGroup.Controls.Add(Me.checkGroupR)
        Me.FileAttributeGroupGroup.Location = New System.Drawing.Point(125, 15)
        Me.FileAttributeGroupGroup.Name = "FileAttributeGroupGroup"
        Me.FileAttributeGroupGroup.Size = New System.Drawing.Size(100, 90)
        Me.FileAttributeGroupGroup.TabIndex = 1
        Me.FileAttributeGroupGroup.TabStop = False
        Me.FileAttributeGroupGroup.Text = "所有グループ"
        '
        'checkGroupX
        '
        Me.checkGroupX.AutoSize = True
        Me.checkGroupX.Location = New System.Drawing.Point(15, 60)
        Me.checkGroupX.Name = "FileGroupX"
        Me.checkGroupX.Size = New System.Drawing.Size(48, 16)
        Me.checkGroupX.TabIndex = 2
        Me.checkGroupX.Text = "実行"
        Me.checkGroupX.UseVisualStyleBackColor = True
        '
        'checkGroupW
        '
        Me.checkGroupW.AutoSize = True
        Me.checkGroupW.Location = New System.Drawing.Point(15, 40)
        Me.checkGroupW.Name = "FileGroupW"
        Me.checkGroupW.Size = New System.Drawing.Size(68, 16)
        Me.checkGroupW.TabIndex = 1
        Me.checkGroupW.Text = "書き込み"
        Me.checkGroupW.UseVisualStyleBackColor = True
        '
        'checkGroupR
        '
        Me.checkGroupR.AutoSize = True
        Me.checkGroupR.Location = New System.Drawing.Point(15, 20)
        Me.checkGroupR.Name = "FileGroupR"
        Me.checkGroupR.Size = New System.Drawing.Size(68, 16)
        Me.checkGroupR.TabIndex = 0
        Me.checkGroupR.Text = "読み込み"
        Me.checkGroupR.UseVisualStyleBackColor = True
        '
        'FileAttributeGroupOther
        '
        Me.FileAttributeGroupOther.Controls.Add(Me.checkOtherX)
        Me.FileAttributeGroupOther.Controls.Add(Me.checkOtherW)
        Me.FileAttributeGroupOther.Controls.Add(Me.checkOtherR)
        Me.FileAttributeGroupOther.Location = New System.Drawing.Point(235, 15)
        Me.FileAttributeGroupOther.Name = "FileAttributeGroupOther"
        Me.FileAttributeGroupOther.Size = New System.Drawing.Size(100, 90)
        Me.FileAttributeGroupOther.TabIndex = 2
        Me.FileAttributeGroupOther.TabStop = False
        Me.FileAttributeGroupOther.Text = "その他"
        '
        'checkOtherX
        '
        Me.checkOtherX.AutoSize = True
        Me.checkOtherX.Location = New System.Drawing.Point(15, 60)
        Me.checkOtherX.Name = "FileOtherX"
        Me.checkOtherX.Size = New System.Drawing.Size(48, 16)
        Me.checkOtherX.TabIndex = 2
        Me.checkOtherX.Text = "実行"
        Me.checkOtherX.UseVisualStyleBackColor = True
        '
        'checkOtherW
        '
        Me.checkOtherW.AutoSize = True
        Me.checkOtherW.Location = New System.Drawing.Point(15, 40)
        Me.checkOtherW.Name = "FileOtherW"
        Me.checkOtherW.Size = New System.Drawing.Size(68, 16)
        Me.checkOtherW.TabIndex = 1
        Me.checkOtherW.Text = "書き込み"
        Me.checkOtherW.UseVisualStyleBackColor = True
        '
        'checkOtherR
        '
        Me.checkOtherR.AutoSize = True
        Me.checkOtherR.Location = New System.Drawing.Point(15, 20)
        Me.checkOtherR.Name = "FileOtherR"
        Me.checkOtherR.Size = New System.Drawing.Size(68, 16)
        Me.checkOtherR.TabIndex = 0
        Me.checkOtherR.Text = "読み込み"
        Me.checkOtherR.UseVisualStyleBackColor = True
        '
        'textPermissionNumber
        '
        Me.textPermissionNumber.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.textPermissionNumber.Location = New System.Drawing.Point(285, 120)
        Me.textPermissionNumber.MaxLength = 3
        Me.textPermissionNumber.Name = "textCurrentNumericPermission"
        Me.textPermissionNumber.Size = New System.Drawing.Size(50, 19)
        Me.textPermissionNumber.TabIndex = 6
        Me.textPermissionNumber.Text = "000"
        Me.textPermissionNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'buttonAttributeOK
        '
        Me.buttonAttributeOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.buttonAttributeOK.Location = New System.Drawing.Point(181, 153)
        Me.buttonAttributeOK.Name = "buttonSwitchOK"
        Me.buttonAttributeOK.Size = New System.Drawing.Size(75, 23)
        Me.buttonAttributeOK.TabIndex = 7
        Me.buttonAttributeOK.Text = "OK(&O)"
        Me.buttonAttributeOK.UseVisualStyleBackColor = True
        '
        'buttonAttributeCancel
        '
        Me.buttonAttributeCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonAttributeCancel.Location = New System.Drawing.Point(262, 153)
        Me.buttonAttributeCancel.Name = "buttonSwitchCancel"
        Me.buttonAttributeCancel.Size = New System.Drawing.Size(75, 23)
        Me.buttonAttributeCancel.TabIndex = 8
        Me.buttonAttributeCancel.Text = "Cancel(&C)"
        Me.buttonAttributeCancel.UseVisualStyleBackColor = True
        '
        'labelNumericPermission
        '
        Me.labelNumericPermission.Location = New System.Drawing.Point(225, 123)
        Me.labelNumericPermission.Name = "labelSwitchIPAddress"
        Me.labelNumericPermission.Size = New System.Drawing.Size(55, 12)
        Me.labelNumericPermission.TabIndex = 5
        Me.labelNumericPermission.Text = "数値表現:"
        '
        'textCurrentPermission
        '
        Me.textCurrentPermission.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.textCurrentPermission.Location = New System.Drawing.Point(130, 120)
        Me.textCurrentPermission.MaxLength = 9
        Me.textCurrentPermission.Name = "textCurrentPermission"
        Me.textCurrentPermission.ReadOnly = True
        Me.textCurrentPermission.Size = New System.Drawing.Size(80, 19)
        Me.textCurrentPermission.TabIndex = 4
        Me.textCurrentPermission.Text = "---------"
        Me.textCurrentPermission.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'labelCurrentPermission
        '
        Me.labelCurrentPermission.Location = New System.Drawing.Point(60, 123)
        Me.labelCurrentPermission.Name = "labelSwitchPort"
        Me.labelCurrentPermission.Size = New System.Drawing.Size(65, 12)
        Me.labelCurrentPermission.TabIndex = 3
        Me.labelCurrentPermission.Text = "現在のアクセス権:"
        '
        'FilePermissionsDialog
        '
        Me.AcceptButton = Me.buttonAttributeOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.buttonAttributeCancel
        Me.ClientSize = New System.Drawing.Size(349, 188)
        Me.ControlBox = False
        Me.Controls.Add(Me.labelCurrentPermission)
        Me.Controls.Add(Me.labelNumericPermission)
        Me.Controls.Add(Me.buttonAttributeCancel)
        Me.Controls.Add(Me.buttonAttributeOK)
        Me.Controls.Add(Me.textCurrentPermission)
        Me.Controls.Add(Me.textPermissionNumber)
        Me.Controls.Add(Me.FileAttributeGroupOther)
        Me.Controls.Add(Me.FileAttributeGroupGroup)
        Me.Controls.Add(Me.FileAttributeGroupOwner)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAttributeSetupByAttribute"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "アクセス権設定(英略表記)"
        Me.FileAttributeGroupOwner.ResumeLayout(False)
        Me.FileAttributeGroupOwner.PerformLayout()
        Me.FileAttributeGroupGroup.ResumeLayout(False)
        Me.FileAttributeGroupGroup.PerformLayout()
        Me.FileAttributeGroupOther.ResumeLayout(False)
        Me.FileAttributeGroupOther.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private FileAttributeGroupOwner As System.Windows.Forms.GroupBox
    Private WithEvents checkOwnerX As System.Windows.Forms.CheckBox
    Private WithEvents checkOwnerW As System.Windows.Forms.CheckBox
    Private WithEvents checkOwnerR As System.Windows.Forms.CheckBox
    Private FileAttributeGroupGroup As System.Windows.Forms.GroupBox
    Private WithEvents checkGroupX As System.Windows.Forms.CheckBox
    Private WithEvents checkGroupW As System.Windows.Forms.CheckBox
    Private WithEvents checkGroupR As System.Windows.Forms.CheckBox
    Private FileAttributeGroupOther As System.Windows.Forms.GroupBox
    Private WithEvents checkOtherX As System.Windows.Forms.CheckBox
    Private WithEvents checkOtherW As System.Windows.Forms.CheckBox
    Private WithEvents checkOtherR As System.Windows.Forms.CheckBox
    Private WithEvents textPermissionNumber As System.Windows.Forms.TextBox
    Private buttonAttributeOK As System.Windows.Forms.Button
    Private buttonAttributeCancel As System.Windows.Forms.Button
    Private labelNumericPermission As System.Windows.Forms.Label
    Private textCurrentPermission As System.Windows.Forms.TextBox
    Private labelCurrentPermission As System.Windows.Forms.Label
End Class
