Partial Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

    Private components As System.ComponentModel.IContainer
    Private WithEvents listViewL As FileListView
    Private WithEvents listViewH As FileListView
    Private MenuStrip1 As MenuStrip
    Private menuHelp As ToolStripMenuItem
    Private WithEvents menuHelpReadme As ToolStripMenuItem
    Private WithEvents menuHelpWebsite As ToolStripMenuItem
    Private WithEvents menuHelpAbout As ToolStripMenuItem
    Private menuHost As ToolStripMenuItem
    Private WithEvents menuHostConnect As ToolStripMenuItem
    Private WithEvents menuHostClose As ToolStripMenuItem
    Private menuCommand As ToolStripMenuItem
    Private WithEvents menuCommandDownload As ToolStripMenuItem
    Private WithEvents menuCommandUpload As ToolStripMenuItem
    Private Sep9 As ToolStripSeparator
    Private WithEvents menuCommandDelete As ToolStripMenuItem
    Private WithEvents menuCommandRename As ToolStripMenuItem
    Private WithEvents menuCommandPermission As ToolStripMenuItem
    Private WithEvents menuCommandDirectoryNew As ToolStripMenuItem
    Private WithEvents toolStrip1 As ToolStrip
    Private toolStripBtnConnect As ToolStripButton
    Private splitContainerMain As SplitContainer
    Private listTextL As TextBox
    Private listTextH As TextBox
    Private WithEvents menuCommandUp As ToolStripMenuItem
    Private toolStripBtnClose As ToolStripButton
    Private WithEvents toolStripComboHost As ToolStripComboBox
    Private toolStripBtnUpload As ToolStripButton
    Private toolStripBtnDownload As ToolStripButton
    Private WithEvents buttonUpL As Button
    Private WithEvents buttonUpH As Button
    Private WithEvents menuCommandSystem As ToolStripMenuItem
    Private WithEvents buttonBrowseL As Button
    Private WithEvents menuHostSetup As ToolStripMenuItem
    Private Sep14 As ToolStripSeparator
    Private toolStripBtnHostSetup As ToolStripButton
    Private menuTools As ToolStripMenuItem
    Private WithEvents menuToolUpdate As ToolStripMenuItem
    Private WithEvents menuToolColumn As ToolStripMenuItem
    Private Sep4 As ToolStripSeparator
    Private WithEvents menuCommandFileNew As ToolStripMenuItem
    Private Sep12 As ToolStripSeparator
    Private WithEvents menuToolPermissionNumber As ToolStripMenuItem
    Private imageList1 As ImageList
    Private Sep15 As ToolStripSeparator
    Private Sep16 As ToolStripSeparator
    Private toolStripBtnDirectoryNew As ToolStripButton
    Private toolStripBtnFileNew As ToolStripButton
    Private toolStripBtnDelete As ToolStripButton
    Private Sep17 As ToolStripSeparator
    Private toolStripBtnUpdate As ToolStripButton
    Private Sep18 As ToolStripSeparator
    Private WithEvents menuHostExit As ToolStripMenuItem
    Private WithEvents toolStripComboTransferMode As ToolStripComboBox
    Private StatusStrip1 As StatusStrip
    Private toolStripLblStatus As ToolStripStatusLabel
    Private toolStripProgress1 As ToolStripProgressBar
    Private WithEvents menuCommandOpen As ToolStripMenuItem
    Private textBox1 As TextBox
    Private toolStripLabelCount As ToolStripStatusLabel
    Private WithEvents menuCommandSize As ToolStripMenuItem
    Private Sep1 As SplitContainer
    Private WithEvents textLog As TextBox
    Private WithEvents menuToolLogClear As ToolStripMenuItem
    Private Sep6 As ToolStripSeparator
    Private WithEvents menuCommandAbort As ToolStripMenuItem
    Private Sep8 As ToolStripSeparator
    Private WithEvents menuToolLogSave As ToolStripMenuItem
    Private Sep11 As ToolStripSeparator
    Private WithEvents menuHostAdd As ToolStripMenuItem
    Private WithEvents menuHostRemove As ToolStripMenuItem
    Private WithEvents menuHostCopy As ToolStripMenuItem

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Initializes the controls in this window.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.imageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.menuHost = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHostAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHostRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.Sep11 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuHostSetup = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHostCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.Sep14 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuHostConnect = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHostClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.Sep18 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuHostExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCommand = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCommandOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCommandUp = New System.Windows.Forms.ToolStripMenuItem()
        Me.Sep9 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuCommandUpload = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCommandDownload = New System.Windows.Forms.ToolStripMenuItem()
        Me.Sep12 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuCommandDirectoryNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCommandFileNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCommandDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCommandRename = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCommandPermission = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCommandSize = New System.Windows.Forms.ToolStripMenuItem()
        Me.Sep4 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuCommandAbort = New System.Windows.Forms.ToolStripMenuItem()
        Me.Sep8 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuCommandSystem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuToolPermissionNumber = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuToolColumn = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuToolUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.Sep6 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuToolLogSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuToolLogClear = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHelpReadme = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHelpWebsite = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.toolStripBtnHostSetup = New System.Windows.Forms.ToolStripButton()
        Me.toolStripComboHost = New System.Windows.Forms.ToolStripComboBox()
        Me.toolStripBtnConnect = New System.Windows.Forms.ToolStripButton()
        Me.toolStripBtnClose = New System.Windows.Forms.ToolStripButton()
        Me.Sep15 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolStripComboTransferMode = New System.Windows.Forms.ToolStripComboBox()
        Me.toolStripBtnUpload = New System.Windows.Forms.ToolStripButton()
        Me.toolStripBtnDownload = New System.Windows.Forms.ToolStripButton()
        Me.Sep16 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolStripBtnDirectoryNew = New System.Windows.Forms.ToolStripButton()
        Me.toolStripBtnFileNew = New System.Windows.Forms.ToolStripButton()
        Me.toolStripBtnDelete = New System.Windows.Forms.ToolStripButton()
        Me.Sep17 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolStripBtnUpdate = New System.Windows.Forms.ToolStripButton()
        Me.splitContainerMain = New System.Windows.Forms.SplitContainer()
        Me.buttonBrowseL = New System.Windows.Forms.Button()
        Me.buttonUpL = New System.Windows.Forms.Button()
        Me.listTextL = New System.Windows.Forms.TextBox()
        Me.listViewL = New FileListView()
        Me.buttonUpH = New System.Windows.Forms.Button()
        Me.listTextH = New System.Windows.Forms.TextBox()
        Me.listViewH = New FileListView()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.toolStripProgress1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.toolStripLblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.toolStripLabelCount = New System.Windows.Forms.ToolStripStatusLabel()
        Me.textBox1 = New System.Windows.Forms.TextBox()
        Me.Sep1 = New System.Windows.Forms.SplitContainer()
        Me.textLog = New System.Windows.Forms.TextBox()
        Me.MenuStrip1.SuspendLayout()
        Me.toolStrip1.SuspendLayout()
        Me.splitContainerMain.Panel1.SuspendLayout()
        Me.splitContainerMain.Panel2.SuspendLayout()
        Me.splitContainerMain.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.Sep1.Panel1.SuspendLayout()
        Me.Sep1.Panel2.SuspendLayout()
        Me.Sep1.SuspendLayout()
        Me.SuspendLayout()
        '
        'imageList1
        '
        Me.imageList1.ImageStream = CType(resources.GetObject("imageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.imageList1.Images.SetKeyName(0, "Folder")
        Me.imageList1.Images.SetKeyName(1, "File")
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuHost, Me.menuCommand, Me.menuTools, Me.menuHelp})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(984, 26)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'menuHost
        '
        Me.menuHost.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuHostAdd, Me.menuHostRemove, Me.Sep11, Me.menuHostSetup, Me.menuHostCopy, Me.Sep14, Me.menuHostConnect, Me.menuHostClose, Me.Sep18, Me.menuHostExit})
        Me.menuHost.Name = "menuHost"
        Me.menuHost.Size = New System.Drawing.Size(75, 22)
        Me.menuHost.Text = "ホスト(&H)"
        '
        'menuHostAdd
        '
        Me.menuHostAdd.Name = "menuHostAdd"
        Me.menuHostAdd.Size = New System.Drawing.Size(167, 22)
        Me.menuHostAdd.Text = "追加(&A)"
        '
        'menuHostRemove
        '
        Me.menuHostRemove.Name = "menuHostRemove"
        Me.menuHostRemove.Size = New System.Drawing.Size(167, 22)
        Me.menuHostRemove.Text = "削除(&R)"
        '
        'Sep11
        '
        Me.Sep11.Name = "Sep11"
        Me.Sep11.Size = New System.Drawing.Size(164, 6)
        '
        'menuHostSetup
        '
        Me.menuHostSetup.Name = "menuHostSetup"
        Me.menuHostSetup.Size = New System.Drawing.Size(167, 22)
        Me.menuHostSetup.Text = "設定(&S)"
        '
        'menuHostCopy
        '
        Me.menuHostCopy.Name = "menuHostCopy"
        Me.menuHostCopy.Size = New System.Drawing.Size(167, 22)
        Me.menuHostCopy.Text = "このコピー(&V)"
        '
        'Sep14
        '
        Me.Sep14.Name = "Sep14"
        Me.Sep14.Size = New System.Drawing.Size(164, 6)
        '
        'menuHostConnect
        '
        Me.menuHostConnect.Name = "menuHostConnect"
        Me.menuHostConnect.Size = New System.Drawing.Size(167, 22)
        Me.menuHostConnect.Text = "接続(&C)"
        '
        'menuHostClose
        '
        Me.menuHostClose.Name = "menuHostClose"
        Me.menuHostClose.Size = New System.Drawing.Size(167, 22)
        Me.menuHostClose.Text = "切断(&T)"
        '
        'Sep18
        '
        Me.Sep18.Name = "Sep18"
        Me.Sep18.Size = New System.Drawing.Size(164, 6)
        '
        'menuHostExit
        '
        Me.menuHostExit.Name = "menuHostExit"
        Me.menuHostExit.Size = New System.Drawing.Size(167, 22)
        Me.menuHostExit.Text = "終了(&X)"
        '
        'menuCommand
        '
        Me.menuCommand.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuCommandOpen, Me.menuCommandUp, Me.Sep9, Me.menuCommandUpload, Me.menuCommandDownload, Me.Sep12, Me.menuCommandDirectoryNew, Me.menuCommandFileNew, Me.menuCommandDelete, Me.menuCommandRename, Me.menuCommandPermission, Me.menuCommandSize, Me.Sep4, Me.menuCommandAbort, Me.Sep8, Me.menuCommandSystem})
        Me.menuCommand.Name = "menuCommand"
        Me.menuCommand.Size = New System.Drawing.Size(86, 22)
        Me.menuCommand.Text = "コマンド(&C)"
        '
        'menuCommandOpen
        '
        Me.menuCommandOpen.Name = "menuCommandOpen"
        Me.menuCommandOpen.Size = New System.Drawing.Size(226, 22)
        Me.menuCommandOpen.Text = "開く/ダブルクリック(&O)"
        '
        'menuCommandUp
        '
        Me.menuCommandUp.Name = "menuCommandUp"
        Me.menuCommandUp.Size = New System.Drawing.Size(226, 22)
        Me.menuCommandUp.Text = "ひとつ上のフォルダ(&G)"
        '
        'Sep9
        '
        Me.Sep9.Name = "Sep9"
        Me.Sep9.Size = New System.Drawing.Size(223, 6)
        '
        'menuCommandUpload
        '
        Me.menuCommandUpload.Name = "menuCommandUpload"
        Me.menuCommandUpload.Size = New System.Drawing.Size(226, 22)
        Me.menuCommandUpload.Text = "アップロード(&U)"
        '
        'menuCommandDownload
        '
        Me.menuCommandDownload.Name = "menuCommandDownload"
        Me.menuCommandDownload.Size = New System.Drawing.Size(226, 22)
        Me.menuCommandDownload.Text = "ダウンロード(&D)"
        '
        'Sep12
        '
        Me.Sep12.Name = "Sep12"
        Me.Sep12.Size = New System.Drawing.Size(223, 6)
        '
        'menuCommandDirectoryNew
        '
        Me.menuCommandDirectoryNew.Name = "menuCommandDirectoryNew"
        Me.menuCommandDirectoryNew.Size = New System.Drawing.Size(226, 22)
        Me.menuCommandDirectoryNew.Text = "新しいフォルダ(&D)"
        '
        'menuCommandFileNew
        '
        Me.menuCommandFileNew.Name = "menuCommandFileNew"
        Me.menuCommandFileNew.Size = New System.Drawing.Size(226, 22)
        Me.menuCommandFileNew.Text = "新しいファイル(&F)"
        '
        'menuCommandDelete
        '
        Me.menuCommandDelete.Name = "menuCommandDelete"
        Me.menuCommandDelete.Size = New System.Drawing.Size(226, 22)
        Me.menuCommandDelete.Text = "削除(&E)"
        '
        'menuCommandRename
        '
        Me.menuCommandRename.Name = "menuCommandRename"
        Me.menuCommandRename.Size = New System.Drawing.Size(226, 22)
        Me.menuCommandRename.Text = "名前変更(&N)"
        '
        'menuCommandPermission
        '
        Me.menuCommandPermission.Name = "menuCommandPermission"
        Me.menuCommandPermission.Size = New System.Drawing.Size(226, 22)
        Me.menuCommandPermission.Text = "ファイルメタ情報の設定(&P)"
        '
        'menuCommandSize
        '
        Me.menuCommandSize.Name = "menuCommandSize"
        Me.menuCommandSize.Size = New System.Drawing.Size(226, 22)
        Me.menuCommandSize.Text = "空き容量(&I)"
        '
        'Sep4
        '
        Me.Sep4.Name = "Sep4"
        Me.Sep4.Size = New System.Drawing.Size(223, 6)
        '
        'menuCommandAbort
        '
        Me.menuCommandAbort.Name = "menuCommandAbort"
        Me.menuCommandAbort.Size = New System.Drawing.Size(226, 22)
        Me.menuCommandAbort.Text = "転送中止(&A)"
        '
        'Sep8
        '
        Me.Sep8.Name = "Sep8"
        Me.Sep8.Size = New System.Drawing.Size(223, 6)
        '
        'menuCommandSystem
        '
        Me.menuCommandSystem.Name = "menuCommandSystem"
        Me.menuCommandSystem.Size = New System.Drawing.Size(226, 22)
        Me.menuCommandSystem.Text = "システム情報(&Y)"
        '
        'menuTools
        '
        Me.menuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuToolPermissionNumber, Me.menuToolColumn, Me.menuToolUpdate, Me.Sep6, Me.menuToolLogSave, Me.menuToolLogClear})
        Me.menuTools.Name = "menuTools"
        Me.menuTools.Size = New System.Drawing.Size(74, 22)
        Me.menuTools.Text = "ツール(&T)"
        '
        'menuToolPermissionNumber
        '
        Me.menuToolPermissionNumber.CheckOnClick = True
        Me.menuToolPermissionNumber.Name = "menuToolPermissionNumber"
        Me.menuToolPermissionNumber.Size = New System.Drawing.Size(215, 22)
        Me.menuToolPermissionNumber.Text = "ファイルメタ情報を数値で表示する(&M)"
        '
        'menuToolColumn
        '
        Me.menuToolColumn.Name = "menuToolColumn"
        Me.menuToolColumn.Size = New System.Drawing.Size(215, 22)
        Me.menuToolColumn.Text = "カラム幅の自動調整(&A)"
        '
        'menuToolUpdate
        '
        Me.menuToolUpdate.Name = "menuToolUpdate"
        Me.menuToolUpdate.Size = New System.Drawing.Size(215, 22)
        Me.menuToolUpdate.Text = "最新の情報に更新(&U)"
        '
        'Sep6
        '
        Me.Sep6.Name = "Sep6"
        Me.Sep6.Size = New System.Drawing.Size(212, 6)
        '
        'menuToolLogSave
        '
        Me.menuToolLogSave.Name = "menuToolLogSave"
        Me.menuToolLogSave.Size = New System.Drawing.Size(215, 22)
        Me.menuToolLogSave.Text = "ログを保存する(&L)"
        '
        'menuToolLogClear
        '
        Me.menuToolLogClear.Name = "menuToolLogClear"
        Me.menuToolLogClear.Size = New System.Drawing.Size(215, 22)
        Me.menuToolLogClear.Text = "ログを消去する(&E)"
        '
        'menuHelp
        '
        Me.menuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuHelpReadme, Me.menuHelpWebsite, Me.menuHelpAbout})
        Me.menuHelp.Name = "menuHelp"
        Me.menuHelp.Size = New System.Drawing.Size(75, 22)
        Me.menuHelp.Text = "ヘルプ(&H)"
        '
        'menuHelpReadme
        '
        Me.menuHelpReadme.Name = "menuHelpReadme"
        Me.menuHelpReadme.Size = New System.Drawing.Size(178, 22)
        Me.menuHelpReadme.Text = "ヘルプ(&H)..."
        '
        'menuHelpWebsite
        '
        Me.menuHelpWebsite.Name = "menuHelpWebsite"
        Me.menuHelpWebsite.Size = New System.Drawing.Size(178, 22)
        Me.menuHelpWebsite.Text = "Webサイトで詳しく(&W)..."
        '
        'menuHelpAbout
        '
        Me.menuHelpAbout.Name = "menuHelpAbout"
        Me.menuHelpAbout.Size = New System.Drawing.Size(178, 22)
        Me.menuHelpAbout.Text = "バージョン情報(&A)..."
        '
        'toolStrip1
        '
        Me.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolStripBtnHostSetup, Me.toolStripComboHost, Me.toolStripBtnConnect, Me.toolStripBtnClose, Me.Sep15, Me.toolStripComboTransferMode, Me.toolStripBtnUpload, Me.toolStripBtnDownload, Me.Sep16, Me.toolStripBtnDirectoryNew, Me.toolStripBtnFileNew, Me.toolStripBtnDelete, Me.Sep17, Me.toolStripBtnUpdate})
        Me.toolStrip1.Location = New System.Drawing.Point(0, 26)
        Me.toolStrip1.Name = "toolStrip1"
        Me.toolStrip1.Size = New System.Drawing.Size(984, 26)
        Me.toolStrip1.TabIndex = 2
        Me.toolStrip1.Text = "toolStrip1"
        '
        'toolStripBtnHostSetup
        '
        Me.toolStripBtnHostSetup.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripBtnHostSetup.Image = CType(resources.GetObject("toolStripBtnHostSetup.Image"), System.Drawing.Image)
        Me.toolStripBtnHostSetup.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripBtnHostSetup.Margin = New System.Windows.Forms.Padding(2, 1, 0, 2)
        Me.toolStripBtnHostSetup.Name = "toolStripBtnHostSetup"
        Me.toolStripBtnHostSetup.Size = New System.Drawing.Size(23, 23)
        Me.toolStripBtnHostSetup.Text = "ホスト設定"
        '
        'toolStripComboHost
        '
        Me.toolStripComboHost.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.toolStripComboHost.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.toolStripComboHost.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.toolStripComboHost.MaxDropDownItems = 20
        Me.toolStripComboHost.Name = "toolStripComboHost"
        Me.toolStripComboHost.Size = New System.Drawing.Size(250, 26)
        '
        'toolStripBtnConnect
        '
        Me.toolStripBtnConnect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripBtnConnect.Image = CType(resources.GetObject("toolStripBtnConnect.Image"), System.Drawing.Image)
        Me.toolStripBtnConnect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripBtnConnect.Name = "toolStripBtnConnect"
        Me.toolStripBtnConnect.Size = New System.Drawing.Size(23, 23)
        Me.toolStripBtnConnect.Text = "接続"
        '
        'toolStripBtnClose
        '
        Me.toolStripBtnClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripBtnClose.Image = CType(resources.GetObject("toolStripBtnClose.Image"), System.Drawing.Image)
        Me.toolStripBtnClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripBtnClose.Name = "toolStripBtnClose"
        Me.toolStripBtnClose.Size = New System.Drawing.Size(23, 23)
        Me.toolStripBtnClose.Text = "切断"
        '
        'Sep15
        '
        Me.Sep15.Name = "Sep15"
        Me.Sep15.Size = New System.Drawing.Size(6, 26)
        '
        'toolStripComboTransferMode
        '
        Me.toolStripComboTransferMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.toolStripComboTransferMode.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.toolStripComboTransferMode.Items.AddRange(New Object() {"自動", "テキスト", "バイナリ"})
        Me.toolStripComboTransferMode.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.toolStripComboTransferMode.MaxDropDownItems = 3
        Me.toolStripComboTransferMode.Name = "toolStripComboTransferMode"
        Me.toolStripComboTransferMode.Size = New System.Drawing.Size(75, 26)
        '
        'toolStripBtnUpload
        '
        Me.toolStripBtnUpload.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripBtnUpload.Image = CType(resources.GetObject("toolStripBtnUpload.Image"), System.Drawing.Image)
        Me.toolStripBtnUpload.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripBtnUpload.Name = "toolStripBtnUpload"
        Me.toolStripBtnUpload.Size = New System.Drawing.Size(23, 23)
        Me.toolStripBtnUpload.Text = "アップロード"
        '
        'toolStripBtnDownload
        '
        Me.toolStripBtnDownload.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripBtnDownload.Image = CType(resources.GetObject("toolStripBtnDownload.Image"), System.Drawing.Image)
        Me.toolStripBtnDownload.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripBtnDownload.Name = "toolStripBtnDownload"
        Me.toolStripBtnDownload.Size = New System.Drawing.Size(23, 23)
        Me.toolStripBtnDownload.Text = "ダウンロード"
        '
        'Sep16
        '
        Me.Sep16.Name = "Sep16"
        Me.Sep16.Size = New System.Drawing.Size(6, 26)
        '
        'toolStripBtnDirectoryNew
        '
        Me.toolStripBtnDirectoryNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripBtnDirectoryNew.Image = CType(resources.GetObject("toolStripBtnDirectoryNew.Image"), System.Drawing.Image)
        Me.toolStripBtnDirectoryNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripBtnDirectoryNew.Name = "toolStripBtnDirectoryNew"
        Me.toolStripBtnDirectoryNew.Size = New System.Drawing.Size(23, 23)
        Me.toolStripBtnDirectoryNew.Text = "フォルダ作成"
        '
        'toolStripBtnFileNew
        '
        Me.toolStripBtnFileNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripBtnFileNew.Image = CType(resources.GetObject("toolStripBtnFileNew.Image"), System.Drawing.Image)
        Me.toolStripBtnFileNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripBtnFileNew.Name = "toolStripBtnFileNew"
        Me.toolStripBtnFileNew.Size = New System.Drawing.Size(23, 23)
        Me.toolStripBtnFileNew.Text = "ファイル作成"
        '
        'toolStripBtnDelete
        '
        Me.toolStripBtnDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripBtnDelete.Image = CType(resources.GetObject("toolStripBtnDelete.Image"), System.Drawing.Image)
        Me.toolStripBtnDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripBtnDelete.Name = "toolStripBtnDelete"
        Me.toolStripBtnDelete.Size = New System.Drawing.Size(23, 23)
        Me.toolStripBtnDelete.Text = "削除"
        '
        'Sep17
        '
        Me.Sep17.Name = "Sep17"
        Me.Sep17.Size = New System.Drawing.Size(6, 26)
        '
        'toolStripBtnUpdate
        '
        Me.toolStripBtnUpdate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripBtnUpdate.Image = CType(resources.GetObject("toolStripBtnUpdate.Image"), System.Drawing.Image)
        Me.toolStripBtnUpdate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripBtnUpdate.Name = "toolStripBtnUpdate"
        Me.toolStripBtnUpdate.Size = New System.Drawing.Size(23, 23)
        Me.toolStripBtnUpdate.Text = "最新の情報に更新"
        '
        'splitContainerMain
        '
        Me.splitContainerMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitContainerMain.Location = New System.Drawing.Point(0, 0)
        Me.splitContainerMain.Name = "splitContainerMain"
        '
        'splitContainerMain.Panel1
        '
        Me.splitContainerMain.Panel1.Controls.Add(Me.buttonBrowseL)
        Me.splitContainerMain.Panel1.Controls.Add(Me.buttonUpL)
        Me.splitContainerMain.Panel1.Controls.Add(Me.listTextL)
        Me.splitContainerMain.Panel1.Controls.Add(Me.listViewL)
        '
        'splitContainerMain.Panel2
        '
        Me.splitContainerMain.Panel2.Controls.Add(Me.buttonUpH)
        Me.splitContainerMain.Panel2.Controls.Add(Me.listTextH)
        Me.splitContainerMain.Panel2.Controls.Add(Me.listViewH)
        Me.splitContainerMain.Size = New System.Drawing.Size(984, 485)
        Me.splitContainerMain.SplitterDistance = 490
        Me.splitContainerMain.SplitterWidth = 2
        Me.splitContainerMain.TabIndex = 0
        '
        'buttonBrowseL
        '
        Me.buttonBrowseL.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonBrowseL.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buttonBrowseL.Location = New System.Drawing.Point(467, 5)
        Me.buttonBrowseL.Name = "buttonBrowseL"
        Me.buttonBrowseL.Size = New System.Drawing.Size(21, 21)
        Me.buttonBrowseL.TabIndex = 2
        Me.buttonBrowseL.Text = "＾"
        Me.buttonBrowseL.UseVisualStyleBackColor = True
        '
        'buttonUpL
        '
        Me.buttonUpL.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buttonUpL.Image = CType(resources.GetObject("buttonUpL.Image"), System.Drawing.Image)
        Me.buttonUpL.Location = New System.Drawing.Point(4, 5)
        Me.buttonUpL.Name = "buttonUpL"
        Me.buttonUpL.Size = New System.Drawing.Size(21, 21)
        Me.buttonUpL.TabIndex = 0
        Me.buttonUpL.UseVisualStyleBackColor = True
        '
        'listTextL
        '
        Me.listTextL.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listTextL.Location = New System.Drawing.Point(29, 5)
        Me.listTextL.Name = "listTextL"
        Me.listTextL.Size = New System.Drawing.Size(434, 19)
        Me.listTextL.TabIndex = 1
        '
        'listViewL
        '
        Me.listViewL.AllowDrop = True
        Me.listViewL.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listViewL.FullRowSelect = True
        Me.listViewL.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.listViewL.HideSelection = False
        Me.listViewL.Location = New System.Drawing.Point(4, 30)
        Me.listViewL.Name = "listViewL"
        Me.listViewL.Size = New System.Drawing.Size(485, 454)
        Me.listViewL.SmallImageList = Me.imageList1
        Me.listViewL.TabIndex = 3
        Me.listViewL.UseCompatibleStateImageBehavior = False
        Me.listViewL.View = System.Windows.Forms.View.Details
        '
        'buttonUpH
        '
        Me.buttonUpH.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buttonUpH.Image = CType(resources.GetObject("buttonUpH.Image"), System.Drawing.Image)
        Me.buttonUpH.Location = New System.Drawing.Point(1, 5)
        Me.buttonUpH.Name = "buttonUpH"
        Me.buttonUpH.Size = New System.Drawing.Size(21, 21)
        Me.buttonUpH.TabIndex = 0
        Me.buttonUpH.UseVisualStyleBackColor = True
        '
        'listTextH
        '
        Me.listTextH.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listTextH.Location = New System.Drawing.Point(26, 5)
        Me.listTextH.Name = "listTextH"
        Me.listTextH.Size = New System.Drawing.Size(462, 19)
        Me.listTextH.TabIndex = 1
        '
        'listViewH
        '
        Me.listViewH.AllowDrop = True
        Me.listViewH.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listViewH.FullRowSelect = True
        Me.listViewH.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.listViewH.HideSelection = False
        Me.listViewH.Location = New System.Drawing.Point(1, 30)
        Me.listViewH.Name = "listViewH"
        Me.listViewH.Size = New System.Drawing.Size(487, 454)
        Me.listViewH.SmallImageList = Me.imageList1
        Me.listViewH.TabIndex = 2
        Me.listViewH.UseCompatibleStateImageBehavior = False
        Me.listViewH.View = System.Windows.Forms.View.Details
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolStripProgress1, Me.toolStripLblStatus, Me.toolStripLabelCount})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 690)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(984, 22)
        Me.StatusStrip1.TabIndex = 4
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'toolStripProgress1
        '
        Me.toolStripProgress1.Name = "toolStripProgress1"
        Me.toolStripProgress1.Size = New System.Drawing.Size(100, 17)
        Me.toolStripProgress1.Visible = False
        '
        'toolStripLblStatus
        '
        Me.toolStripLblStatus.Margin = New System.Windows.Forms.Padding(5, 3, 0, 2)
        Me.toolStripLblStatus.Name = "toolStripLblStatus"
        Me.toolStripLblStatus.Size = New System.Drawing.Size(873, 18)
        Me.toolStripLblStatus.Spring = True
        Me.toolStripLblStatus.Text = "Progress Status"
        Me.toolStripLblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.toolStripLblStatus.Visible = False
        '
        'toolStripLabelCount
        '
        Me.toolStripLabelCount.Name = "toolStripLabelCount"
        Me.toolStripLabelCount.Size = New System.Drawing.Size(91, 18)
        Me.toolStripLabelCount.Text = "File Count Label"
        Me.toolStripLabelCount.Visible = False
        '
        'textBox1
        '
        Me.textBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.textBox1.Location = New System.Drawing.Point(0, 0)
        Me.textBox1.Name = "textBox1"
        Me.textBox1.Size = New System.Drawing.Size(12, 12)
        Me.textBox1.TabIndex = 0
        '
        'Sep1
        '
        Me.Sep1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Sep1.Location = New System.Drawing.Point(0, 52)
        Me.Sep1.Name = "Sep1"
        Me.Sep1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'Sep1.Panel1
        '
        Me.Sep1.Panel1.Controls.Add(Me.splitContainerMain)
        '
        'Sep1.Panel2
        '
        Me.Sep1.Panel2.Controls.Add(Me.textLog)
        Me.Sep1.Size = New System.Drawing.Size(984, 638)
        Me.Sep1.SplitterDistance = 485
        Me.Sep1.SplitterWidth = 2
        Me.Sep1.TabIndex = 3
        '
        'textLog
        '
        Me.textLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textLog.Location = New System.Drawing.Point(4, 1)
        Me.textLog.Multiline = True
        Me.textLog.Name = "textLog"
        Me.textLog.ReadOnly = True
        Me.textLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textLog.Size = New System.Drawing.Size(976, 146)
        Me.textLog.TabIndex = 0
        Me.textLog.TabStop = False
        '
        'MainForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(984, 712)
        Me.Controls.Add(Me.Sep1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.toolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.textBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(600, 450)
        Me.Name = "FormMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DsaPixFTP"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.toolStrip1.ResumeLayout(False)
        Me.toolStrip1.PerformLayout()
        Me.splitContainerMain.Panel1.ResumeLayout(False)
        Me.splitContainerMain.Panel1.PerformLayout()
        Me.splitContainerMain.Panel2.ResumeLayout(False)
        Me.splitContainerMain.Panel2.PerformLayout()
        Me.splitContainerMain.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.Sep1.Panel1.ResumeLayout(False)
        Me.Sep1.Panel2.ResumeLayout(False)
        Me.Sep1.Panel2.PerformLayout()
        Me.Sep1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
