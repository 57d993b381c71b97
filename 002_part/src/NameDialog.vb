''' <summary>
''' Text-input dialog whose title and label text come from the constructor; the form widens to the
''' label's measured pixel width plus 40 when its current width is smaller. Properties expose the
''' text box's content and IME mode, plus two flags read when closing. Closing with OK first trims
''' the text if auto-trim is on (the default), then, unless empty input is allowed (off by default),
''' an empty result shows an informational message, cancels the close and refocuses the text box.
''' Any other dialog result skips both checks. GetFolderName and Clear read and overwrite that same
''' text.
''' </summary>
Public NotInheritable Class NameDialog
  Inherits System.Windows.Forms.Form
  Private TrimFlg As Boolean = True
  Private EmptyFlg As Boolean = False

  'コンストラクタ
  Public Sub New(ByVal ipLabelText As String, ByVal ipFormTitle As String)
    'この呼び出しはデザイナで必要です。
    InitializeComponent()

    '初期化を行う
    Me.Text = ipFormTitle
    Me.labelInfo.Text = ipLabelText

    'ラベルの長さによって、フォームの幅を変更する
    Dim g As Graphics = Me.CreateGraphics()
    g.PageUnit = GraphicsUnit.Pixel
    Dim tmpLabelWidth As Integer = g.MeasureString(ipLabelText, Me.labelInfo.Font).Width
    g.Dispose()

    '表示上余裕を持たせる（範囲外のため）
    tmpLabelWidth = tmpLabelWidth + 40

    If Me.Width < tmpLabelWidth Then
      Me.Width = tmpLabelWidth
    End If
  End Sub 'New

  '入力された文字列を、自動でTrimする機能
  Public Property AutoTrimEnabled() As Boolean
		Get
			Return TrimFlg
		End Get
		Set(ByVal value As Boolean)
			TrimFlg = value
		End Set
  End Property

  'デフォルトの入力値がヌルの場合にOKを押下できるか
  Public Property OkEnabledEmpty() As Boolean
		Get
			Return EmptyFlg
		End Get
		Set(ByVal value As Boolean)
			EmptyFlg = value
		End Set
  End Property

  '入力状態を設定する機能
  Public Property InputImeMode() As ImeMode
		Get
			Return Me.textDirName.ImeMode
		End Get
		Set(ByVal value As ImeMode)
			Me.textDirName.ImeMode = value
		End Set
  End Property

  Public Property InputText() As String
		Get
			Return Me.textDirName.Text
		End Get
		Set(ByVal value As String)

			Me.textDirName.Text = value
		End Set
  End Property

  Public Function GetFolderName() As String
    Return Me.InputText
  End Function

  Public Sub Clear(ByVal name As String)
    Me.InputText = name
  End Sub

  '入力が空の場合にOKでの終了をブロックする機能
  Private Sub NameDialog_FormClosing(ByVal sender As Object, _
                                     ByVal e As FormClosingEventArgs) _
        Handles Me.FormClosing

    If Me.DialogResult <> DialogResult.OK Then Return

    If TrimFlg Then
      Me.textDirName.Text = Me.textDirName.Text.Trim
    End If
    If Not EmptyFlg AndAlso Me.textDirName.Text = String.Empty Then
      '入力が空の場合はOKを許容しない
      Dim msg As String = "「フォルダ名」を入力してください。"
      MessageBox.Show(msg, "", _
            MessageBoxButtons.OK, _
            MessageBoxIcon.Information)
      e.Cancel = True
      Me.textDirName.Focus()
    End If
  End Sub
End Class
