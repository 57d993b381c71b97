Partial Public NotInheritable Class HostCopyDialog
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer = Nothing

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    Private Sub InitializeComponent()
        Me.buttonSwitchCancel = New System.Windows.Forms.Button()
        Me.buttonSwitchOK = New System.Windows.Forms.Button()
        Me.labelSwitchIPAddress = New System.Windows.Forms.Label()
        Me.labelSwitchPort = New System.Windows.Forms.Label()
        Me.comboIPAddress1 = New System.Windows.Forms.ComboBox()
        Me.comboIPAddress2 = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'buttonSwitchCancel
        '
        Me.buttonSwitchCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonSwitchCancel.FlatStyle = System.Windows.Forms.FlatStyle.[System]
        Me.buttonSwitchCancel.Location = New System.Drawing.Point(290, 83)
        Me.buttonSwitchCancel.Name = "buttonSwitchCancel"
        Me.buttonSwitchCancel.Size = New System.Drawing.Size(90, 23)
        Me.buttonSwitchCancel.TabIndex = 5
        Me.buttonSwitchCancel.Text = "Cancel(&C)"
        '
        'buttonSwitchOK
        '
        Me.buttonSwitchOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.buttonSwitchOK.FlatStyle = System.Windows.Forms.FlatStyle.[System]
        Me.buttonSwitchOK.Location = New System.Drawing.Point(194, 83)
        Me.buttonSwitchOK.Name = "buttonSwitchOK"
        Me.buttonSwitchOK.Size = New System.Drawing.Size(90, 23)
        Me.buttonSwitchOK.TabIndex = 4
        Me.buttonSwitchOK.Text = "OK(&O)"
        '
        'labelSwitchIPAddress
        '
        Me.labelSwitchIPAddress.Location = New System.Drawing.Point(15, 45)
        Me.labelSwitchIPAddress.Name = "labelSwitchIPAddress"
        Me.labelSwitchIPAddress.Size = New System.Drawing.Size(60, 20)
        Me.labelSwitchIPAddress.TabIndex = 2
        Me.labelSwitchIPAddress.Text = "切り換え先:"
        Me.labelSwitchIPAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'labelSwitchPort
        '
        Me.labelSwitchPort.Location = New System.Drawing.Point(15, 15)
        Me.labelSwitchPort.Name = "labelSwitchPort"
        Me.labelSwitchPort.Size = New System.Drawing.Size(60, 20)
        Me.labelSwitchPort.TabIndex = 0
        Me.labelSwitchPort.Text = "切り換え元:"
        Me.labelSwitchPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comboIPAddress1
        '
        Me.comboIPAddress1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboIPAddress1.FormattingEnabled = True
        Me.comboIPAddress1.Location = New System.Drawing.Point(80, 15)
        Me.comboIPAddress1.MaxDropDownItems = 10
        Me.comboIPAddress1.Name = "comboIPAddress1"
        Me.comboIPAddress1.Size = New System.Drawing.Size(300, 20)
        Me.comboIPAddress1.TabIndex = 1
        '
        'comboIPAddress2
        '
        Me.comboIPAddress2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboIPAddress2.FormattingEnabled = True
        Me.comboIPAddress2.Location = New System.Drawing.Point(80, 46)
        Me.comboIPAddress2.MaxDropDownItems = 10
        Me.comboIPAddress2.Name = "comboIPAddress2"
        Me.comboIPAddress2.Size = New System.Drawing.Size(300, 20)
        Me.comboIPAddress2.TabIndex = 3
        '
        'HostCopyDialog
        '
        Me.AcceptButton = Me.buttonSwitchOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.buttonSwitchCancel
        Me.ClientSize = New System.Drawing.Size(394, 122)
        Me.ControlBox = False
        Me.Controls.Add(Me.comboIPAddress2)
        Me.Controls.Add(Me.comboIPAddress1)
        Me.Controls.Add(Me.labelSwitchPort)
        Me.Controls.Add(Me.buttonSwitchCancel)
        Me.Controls.Add(Me.buttonSwitchOK)
        Me.Controls.Add(Me.labelSwitchIPAddress)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSwitchHosts"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "通信先の切り換え"
        Me.ResumeLayout(False)

    End Sub
    Private buttonSwitchCancel As System.Windows.Forms.Button
    Private buttonSwitchOK As System.Windows.Forms.Button
    Private labelSwitchIPAddress As System.Windows.Forms.Label
    Private labelSwitchPort As System.Windows.Forms.Label
    Private comboIPAddress1 As System.Windows.Forms.ComboBox
    Private comboIPAddress2 As System.Windows.Forms.ComboBox
End Class
