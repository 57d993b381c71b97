Partial Public NotInheritable Class NameDialog
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' 必要なデザイナー変数です。
  ''' </summary>
  Private components As System.ComponentModel.IContainer = Nothing

  ''' <summary>
  ''' 使用されているリソースをすべてクリーンアップします。
  ''' </summary>
  ''' <param name="disposing">マネージ リソースを破棄する場合は True を指定し、その他の場合は False を指定します。</param>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso (components IsNot Nothing) Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

#Region " Windows フォーム デザイナーで生成されたコード "

  ''' <summary>
  ''' デザイナー サポートに必要なメソッドです。
  ''' このメソッドの内容をコード エディタで変更しないでください。
  ''' </summary>
  Private Sub InitializeComponent()
    Me.buttonOK = New System.Windows.Forms.Button
    Me.buttonCancel = New System.Windows.Forms.Button
    Me.textDirName = New System.Windows.Forms.TextBox
    Me.labelInfo = New System.Windows.Forms.Label
    Me.SuspendLayout()
    '
    'buttonOK
    '
    Me.buttonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.buttonOK.Location = New System.Drawing.Point(76, 58)
    Me.buttonOK.Name = "buttonOK"
    Me.buttonOK.Size = New System.Drawing.Size(75, 23)
    Me.buttonOK.TabIndex = 2
    Me.buttonOK.Text = "OK"
    Me.buttonOK.UseVisualStyleBackColor = True
    '
    'buttonCancel
    '
    Me.buttonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.buttonCancel.Location = New System.Drawing.Point(157, 58)
    Me.buttonCancel.Name = "buttonCancel"
    Me.buttonCancel.Size = New System.Drawing.Size(75, 23)
    Me.buttonCancel.TabIndex = 3
    Me.buttonCancel.Text = "キャンセル"
    Me.buttonCancel.UseVisualStyleBackColor = True
    '
    'textDirName
    '
    Me.textDirName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.textDirName.Location = New System.Drawing.Point(12, 30)
    Me.textDirName.Name = "textDirName"
    Me.textDirName.Size = New System.Drawing.Size(220, 19)
    Me.textDirName.TabIndex = 1
    '
    'labelInfo
    '
    Me.labelInfo.AutoSize = True
    Me.labelInfo.Location = New System.Drawing.Point(12, 12)
    Me.labelInfo.Name = "labelInfo"
    Me.labelInfo.Size = New System.Drawing.Size(63, 12)
    Me.labelInfo.TabIndex = 0
    Me.labelInfo.Text = "フォルダ名："
    '
    'NameDialog
    '
    Me.AcceptButton = Me.buttonOK
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.CancelButton = Me.buttonCancel
    Me.ClientSize = New System.Drawing.Size(244, 93)
    Me.ControlBox = False
    Me.Controls.Add(Me.labelInfo)
    Me.Controls.Add(Me.textDirName)
    Me.Controls.Add(Me.buttonCancel)
    Me.Controls.Add(Me.buttonOK)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "NameDialog"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "ReadText"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

#End Region

  Private buttonOK As System.Windows.Forms.Button
  Private buttonCancel As System.Windows.Forms.Button
  Private textDirName As System.Windows.Forms.TextBox
  Private labelInfo As System.Windows.Forms.Label
End Class
