Partial Public NotInheritable Class HostEditDialog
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

    Private Sub InitializeComponent()
        Me.label1 = New System.Windows.Forms.Label()
        Me.textHostName = New System.Windows.Forms.TextBox()
        Me.label2 = New System.Windows.Forms.Label()
        Me.textHost = New System.Windows.Forms.TextBox()
        Me.label3 = New System.Windows.Forms.Label()
        Me.textUser = New System.Windows.Forms.TextBox()
        Me.label4 = New System.Windows.Forms.Label()
        Me.textPassword = New System.Windows.Forms.TextBox()
        Me.label5 = New System.Windows.Forms.Label()
        Me.numericPort = New System.Windows.Forms.NumericUpDown()
        Me.label6 = New System.Windows.Forms.Label()
        Me.comboConnectMode = New System.Windows.Forms.ComboBox()
        Me.label7 = New System.Windows.Forms.Label()
        Me.textAsciiExtensions = New System.Windows.Forms.TextBox()
        Me.label8 = New System.Windows.Forms.Label()
        Me.checkConnectionCheck = New System.Windows.Forms.CheckBox()
        Me.label9 = New System.Windows.Forms.Label()
        Me.numericConnectionCheckInterval = New System.Windows.Forms.NumericUpDown()
        Me.label10 = New System.Windows.Forms.Label()
        Me.comboSecurityMode = New System.Windows.Forms.ComboBox()
        Me.label11 = New System.Windows.Forms.Label()
        Me.comboFtpsType = New System.Windows.Forms.ComboBox()
        Me.label12 = New System.Windows.Forms.Label()
        Me.checkDataEncryption = New System.Windows.Forms.CheckBox()
        Me.label13 = New System.Windows.Forms.Label()
        Me.textStartPathL = New System.Windows.Forms.TextBox()
        Me.label14 = New System.Windows.Forms.Label()
        Me.textStartPathH = New System.Windows.Forms.TextBox()
        Me.label15 = New System.Windows.Forms.Label()
        Me.checkConnectDialup = New System.Windows.Forms.CheckBox()
        Me.label16 = New System.Windows.Forms.Label()
        Me.textEntryName = New System.Windows.Forms.TextBox()
        Me.buttonOK = New System.Windows.Forms.Button()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(15, 15)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(150, 20)
        Me.label1.TabIndex = 0
        Me.label1.Text = "ホスト名:"
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'textHostName
        '
        Me.textHostName.Location = New System.Drawing.Point(170, 15)
        Me.textHostName.Name = "textHostName"
        Me.textHostName.Size = New System.Drawing.Size(260, 20)
        Me.textHostName.TabIndex = 1
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(15, 42)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(150, 20)
        Me.label2.TabIndex = 2
        Me.label2.Text = "アドレス:"
        Me.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'textHost
        '
        Me.textHost.Location = New System.Drawing.Point(170, 42)
        Me.textHost.Name = "textHost"
        Me.textHost.Size = New System.Drawing.Size(260, 20)
        Me.textHost.TabIndex = 3
        '
        'label3
        '
        Me.label3.Location = New System.Drawing.Point(15, 69)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(150, 20)
        Me.label3.TabIndex = 4
        Me.label3.Text = "ユーザー名:"
        Me.label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'textUser
        '
        Me.textUser.Location = New System.Drawing.Point(170, 69)
        Me.textUser.Name = "textUser"
        Me.textUser.Size = New System.Drawing.Size(260, 20)
        Me.textUser.TabIndex = 5
        '
        'label4
        '
        Me.label4.Location = New System.Drawing.Point(15, 96)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(150, 20)
        Me.label4.TabIndex = 6
        Me.label4.Text = "パスワード:"
        Me.label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'textPassword
        '
        Me.textPassword.PasswordChar = "*"c
        Me.textPassword.Location = New System.Drawing.Point(170, 96)
        Me.textPassword.Name = "textPassword"
        Me.textPassword.Size = New System.Drawing.Size(260, 20)
        Me.textPassword.TabIndex = 7
        '
        'label5
        '
        Me.label5.Location = New System.Drawing.Point(15, 123)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(150, 20)
        Me.label5.TabIndex = 8
        Me.label5.Text = "ポート番号:"
        Me.label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numericPort
        '
        Me.numericPort.Maximum = New Decimal(65535)
        Me.numericPort.Minimum = New Decimal(1)
        Me.numericPort.Location = New System.Drawing.Point(170, 123)
        Me.numericPort.Name = "numericPort"
        Me.numericPort.Size = New System.Drawing.Size(260, 20)
        Me.numericPort.TabIndex = 9
        '
        'label6
        '
        Me.label6.Location = New System.Drawing.Point(15, 150)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(150, 20)
        Me.label6.TabIndex = 10
        Me.label6.Text = "接続モード:"
        Me.label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comboConnectMode
        '
        Me.comboConnectMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboConnectMode.Items.AddRange(New Object() {"パッシブ", "アクティブ"})
        Me.comboConnectMode.Location = New System.Drawing.Point(170, 150)
        Me.comboConnectMode.Name = "comboConnectMode"
        Me.comboConnectMode.Size = New System.Drawing.Size(260, 20)
        Me.comboConnectMode.TabIndex = 11
        '
        'label7
        '
        Me.label7.Location = New System.Drawing.Point(15, 177)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(150, 20)
        Me.label7.TabIndex = 12
        Me.label7.Text = "ASCII 転送の拡張子:"
        Me.label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'textAsciiExtensions
        '
        Me.textAsciiExtensions.Location = New System.Drawing.Point(170, 177)
        Me.textAsciiExtensions.Name = "textAsciiExtensions"
        Me.textAsciiExtensions.Size = New System.Drawing.Size(260, 20)
        Me.textAsciiExtensions.TabIndex = 13
        '
        'label8
        '
        Me.label8.Location = New System.Drawing.Point(15, 204)
        Me.label8.Name = "label8"
        Me.label8.Size = New System.Drawing.Size(150, 20)
        Me.label8.TabIndex = 14
        Me.label8.Text = "接続の確認:"
        Me.label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'checkConnectionCheck
        '
        Me.checkConnectionCheck.Text = "定期的に確認する"
        Me.checkConnectionCheck.Location = New System.Drawing.Point(170, 204)
        Me.checkConnectionCheck.Name = "checkConnectionCheck"
        Me.checkConnectionCheck.Size = New System.Drawing.Size(260, 20)
        Me.checkConnectionCheck.TabIndex = 15
        '
        'label9
        '
        Me.label9.Location = New System.Drawing.Point(15, 231)
        Me.label9.Name = "label9"
        Me.label9.Size = New System.Drawing.Size(150, 20)
        Me.label9.TabIndex = 16
        Me.label9.Text = "確認の間隔 (秒):"
        Me.label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numericConnectionCheckInterval
        '
        Me.numericConnectionCheckInterval.Maximum = New Decimal(3600)
        Me.numericConnectionCheckInterval.Minimum = New Decimal(1)
        Me.numericConnectionCheckInterval.Location = New System.Drawing.Point(170, 231)
        Me.numericConnectionCheckInterval.Name = "numericConnectionCheckInterval"
        Me.numericConnectionCheckInterval.Size = New System.Drawing.Size(260, 20)
        Me.numericConnectionCheckInterval.TabIndex = 17
        '
        'label10
        '
        Me.label10.Location = New System.Drawing.Point(15, 258)
        Me.label10.Name = "label10"
        Me.label10.Size = New System.Drawing.Size(150, 20)
        Me.label10.TabIndex = 18
        Me.label10.Text = "セキュリティ:"
        Me.label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comboSecurityMode
        '
        Me.comboSecurityMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboSecurityMode.Items.AddRange(New Object() {"なし", "SSL", "TLS"})
        Me.comboSecurityMode.Location = New System.Drawing.Point(170, 258)
        Me.comboSecurityMode.Name = "comboSecurityMode"
        Me.comboSecurityMode.Size = New System.Drawing.Size(260, 20)
        Me.comboSecurityMode.TabIndex = 19
        '
        'label11
        '
        Me.label11.Location = New System.Drawing.Point(15, 285)
        Me.label11.Name = "label11"
        Me.label11.Size = New System.Drawing.Size(150, 20)
        Me.label11.TabIndex = 20
        Me.label11.Text = "FTPS の種類:"
        Me.label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comboFtpsType
        '
        Me.comboFtpsType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboFtpsType.Items.AddRange(New Object() {"なし", "Explicit", "Implicit"})
        Me.comboFtpsType.Location = New System.Drawing.Point(170, 285)
        Me.comboFtpsType.Name = "comboFtpsType"
        Me.comboFtpsType.Size = New System.Drawing.Size(260, 20)
        Me.comboFtpsType.TabIndex = 21
        '
        'label12
        '
        Me.label12.Location = New System.Drawing.Point(15, 312)
        Me.label12.Name = "label12"
        Me.label12.Size = New System.Drawing.Size(150, 20)
        Me.label12.TabIndex = 22
        Me.label12.Text = "データの暗号化:"
        Me.label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'checkDataEncryption
        '
        Me.checkDataEncryption.Text = "データ チャネルも暗号化する"
        Me.checkDataEncryption.Location = New System.Drawing.Point(170, 312)
        Me.checkDataEncryption.Name = "checkDataEncryption"
        Me.checkDataEncryption.Size = New System.Drawing.Size(260, 20)
        Me.checkDataEncryption.TabIndex = 23
        '
        'label13
        '
        Me.label13.Location = New System.Drawing.Point(15, 339)
        Me.label13.Name = "label13"
        Me.label13.Size = New System.Drawing.Size(150, 20)
        Me.label13.TabIndex = 24
        Me.label13.Text = "ローカルの開始フォルダ:"
        Me.label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'textStartPathL
        '
        Me.textStartPathL.Location = New System.Drawing.Point(170, 339)
        Me.textStartPathL.Name = "textStartPathL"
        Me.textStartPathL.Size = New System.Drawing.Size(260, 20)
        Me.textStartPathL.TabIndex = 25
        '
        'label14
        '
        Me.label14.Location = New System.Drawing.Point(15, 366)
        Me.label14.Name = "label14"
        Me.label14.Size = New System.Drawing.Size(150, 20)
        Me.label14.TabIndex = 26
        Me.label14.Text = "ホストの開始フォルダ:"
        Me.label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'textStartPathH
        '
        Me.textStartPathH.Location = New System.Drawing.Point(170, 366)
        Me.textStartPathH.Name = "textStartPathH"
        Me.textStartPathH.Size = New System.Drawing.Size(260, 20)
        Me.textStartPathH.TabIndex = 27
        '
        'label15
        '
        Me.label15.Location = New System.Drawing.Point(15, 393)
        Me.label15.Name = "label15"
        Me.label15.Size = New System.Drawing.Size(150, 20)
        Me.label15.TabIndex = 28
        Me.label15.Text = "ダイアルアップ:"
        Me.label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'checkConnectDialup
        '
        Me.checkConnectDialup.Text = "接続の前にダイアルアップする"
        Me.checkConnectDialup.Location = New System.Drawing.Point(170, 393)
        Me.checkConnectDialup.Name = "checkConnectDialup"
        Me.checkConnectDialup.Size = New System.Drawing.Size(260, 20)
        Me.checkConnectDialup.TabIndex = 29
        '
        'label16
        '
        Me.label16.Location = New System.Drawing.Point(15, 420)
        Me.label16.Name = "label16"
        Me.label16.Size = New System.Drawing.Size(150, 20)
        Me.label16.TabIndex = 30
        Me.label16.Text = "エントリ名:"
        Me.label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'textEntryName
        '
        Me.textEntryName.Location = New System.Drawing.Point(170, 420)
        Me.textEntryName.Name = "textEntryName"
        Me.textEntryName.Size = New System.Drawing.Size(260, 20)
        Me.textEntryName.TabIndex = 31
        '
        'buttonOK
        '
        Me.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.buttonOK.FlatStyle = System.Windows.Forms.FlatStyle.[System]
        Me.buttonOK.Location = New System.Drawing.Point(244, 457)
        Me.buttonOK.Name = "buttonOK"
        Me.buttonOK.Size = New System.Drawing.Size(90, 23)
        Me.buttonOK.TabIndex = 32
        Me.buttonOK.Text = "OK(&O)"
        '
        'buttonCancel
        '
        Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.[System]
        Me.buttonCancel.Location = New System.Drawing.Point(340, 457)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(90, 23)
        Me.buttonCancel.TabIndex = 33
        Me.buttonCancel.Text = "Cancel(&C)"
        '
        'HostEditDialog
        '
        Me.AcceptButton = Me.buttonOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.buttonCancel
        Me.ClientSize = New System.Drawing.Size(445, 495)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.textHostName)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.textHost)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.textUser)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.textPassword)
        Me.Controls.Add(Me.label5)
        Me.Controls.Add(Me.numericPort)
        Me.Controls.Add(Me.label6)
        Me.Controls.Add(Me.comboConnectMode)
        Me.Controls.Add(Me.label7)
        Me.Controls.Add(Me.textAsciiExtensions)
        Me.Controls.Add(Me.label8)
        Me.Controls.Add(Me.checkConnectionCheck)
        Me.Controls.Add(Me.label9)
        Me.Controls.Add(Me.numericConnectionCheckInterval)
        Me.Controls.Add(Me.label10)
        Me.Controls.Add(Me.comboSecurityMode)
        Me.Controls.Add(Me.label11)
        Me.Controls.Add(Me.comboFtpsType)
        Me.Controls.Add(Me.label12)
        Me.Controls.Add(Me.checkDataEncryption)
        Me.Controls.Add(Me.label13)
        Me.Controls.Add(Me.textStartPathL)
        Me.Controls.Add(Me.label14)
        Me.Controls.Add(Me.textStartPathH)
        Me.Controls.Add(Me.label15)
        Me.Controls.Add(Me.checkConnectDialup)
        Me.Controls.Add(Me.label16)
        Me.Controls.Add(Me.textEntryName)
        Me.Controls.Add(Me.buttonOK)
        Me.Controls.Add(Me.buttonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HostEditDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ホストの設定"
        Me.ResumeLayout(False)

    End Sub
    Private label1 As System.Windows.Forms.Label
    Private textHostName As System.Windows.Forms.TextBox
    Private label2 As System.Windows.Forms.Label
    Private textHost As System.Windows.Forms.TextBox
    Private label3 As System.Windows.Forms.Label
    Private textUser As System.Windows.Forms.TextBox
    Private label4 As System.Windows.Forms.Label
    Private textPassword As System.Windows.Forms.TextBox
    Private label5 As System.Windows.Forms.Label
    Private numericPort As System.Windows.Forms.NumericUpDown
    Private label6 As System.Windows.Forms.Label
    Private comboConnectMode As System.Windows.Forms.ComboBox
    Private label7 As System.Windows.Forms.Label
    Private textAsciiExtensions As System.Windows.Forms.TextBox
    Private label8 As System.Windows.Forms.Label
    Private checkConnectionCheck As System.Windows.Forms.CheckBox
    Private label9 As System.Windows.Forms.Label
    Private numericConnectionCheckInterval As System.Windows.Forms.NumericUpDown
    Private label10 As System.Windows.Forms.Label
    Private comboSecurityMode As System.Windows.Forms.ComboBox
    Private label11 As System.Windows.Forms.Label
    Private comboFtpsType As System.Windows.Forms.ComboBox
    Private label12 As System.Windows.Forms.Label
    Private checkDataEncryption As System.Windows.Forms.CheckBox
    Private label13 As System.Windows.Forms.Label
    Private textStartPathL As System.Windows.Forms.TextBox
    Private label14 As System.Windows.Forms.Label
    Private textStartPathH As System.Windows.Forms.TextBox
    Private label15 As System.Windows.Forms.Label
    Private checkConnectDialup As System.Windows.Forms.CheckBox
    Private label16 As System.Windows.Forms.Label
    Private textEntryName As System.Windows.Forms.TextBox
    Private WithEvents buttonOK As System.Windows.Forms.Button
    Private buttonCancel As System.Windows.Forms.Button
End Class
