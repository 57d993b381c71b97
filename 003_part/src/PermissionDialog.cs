/*
 * Keeps a permission as two strings, a digit form in strMode and a symbolic form in strChmod, and
 * keeps the two text boxes and nine check boxes in step with them. The constructor parses the
 * starting value through ModeConverter, and Load then writes the fields out to the boxes. Ticking
 * a box sums the box Tags into a new digit string, reparses it and redraws the boxes. A typed
 * value takes effect on Return or when focus leaves its box. The two getters return whatever the
 * last parse or sum left in the fields.
 */
using System;
using System.Windows.Forms;

public sealed partial class PermissionDialog : System.Windows.Forms.Form
{

	/// <summary>
	/// Set while f_value_check writes Checked. Each write raises CheckedChanged, and without this
	/// flag the handler would recompute strMode from boxes that are only half updated, overwriting
	/// the value being shown.
	/// </summary>
	private bool m_settingBoxes;
	private string strMode = string.Empty;
	private string strChmod = string.Empty;

	public PermissionDialog(string sMode)
	{
		InitializeComponent();
		// Both fields are filled here, before Load runs, so the first f_value_check has values to
		// display.
		Mode_and_chmod(sMode);
	}

	/// <summary>
	/// アクセス権コードの取得（0～777）
	/// </summary>
	/// <remarks></remarks>
	public string GetOctalValue()
	{
		return strMode;
	}

	/// <summary>
	/// アクセス権コードの取得（"rw-rw-rw-"）
	/// </summary>
	/// <remarks></remarks>
	public string GetSymbolicValue()
	{
		return strChmod;
	}

	/// <summary>
	/// フォーム・ロード
	/// </summary>
	/// <remarks></remarks>
	private void PermissionDialog_Load(object sender, EventArgs e)
	{
		// The Tags and the characters tested in f_value_check must pair up: the 読取 box (R) gets
		// 400 and is set from 'r' at position 0, and so on. Each digit of the sum stays within 0–7,
		// e.g. 400+200+40+4 = 644.
		chkUsrR.Tag = 400;
		chkUsrW.Tag = 200;
		chkUsrX.Tag = 100;
		chkGrpR.Tag = 40;
		chkGrpW.Tag = 20;
		chkGrpX.Tag = 10;
		chkAllR.Tag = 4;
		chkAllW.Tag = 2;
		chkAllX.Tag = 1;
		f_value_check();
	}

	/// <summary>
	/// チェックボックス変更処理
	/// </summary>
	/// <remarks></remarks>
	private void f_Check_CheckedChenged(object sender, EventArgs e)
	{
		if (!m_settingBoxes) {
			f_value_calc();
			f_value_check();
		}
	}

	/// <summary>
	/// テキストボックスアクティブ時の処理
	/// </summary>
	/// <param name="sender"></param>
	/// <param name="e"></param>
	/// <remarks></remarks>
	private void txtAccessModeValue_Enter(object sender, EventArgs e)
	{
		// Clearing AcceptButton while this box has focus keeps Return from closing the dialog
		// through OK, so KeyDown can apply the typed value instead.
		AcceptButton = null;
	}

	/// <summary>
	/// フォーカス抜け処理
	/// </summary>
	/// <remarks></remarks>
	private void txtAccessModeValue_Leave(object sender, EventArgs e)
	{
		AcceptButton = cmdOK;
		// The typed text is reparsed, and f_value_check then writes the parsed strMode, not the
		// raw text, back into the box.
		Mode_and_chmod(this.txtAccessModeValue.Text);
		f_value_check();
	}

	/// <summary>
	/// キー押下対応
	/// </summary>
	/// <remarks></remarks>
	private void txtAccessModeValue_KeyDown(object sender, KeyEventArgs e)
	{
		// リターンキー
		if (e.KeyCode == Keys.Return) {
			Mode_and_chmod(this.txtAccessModeValue.Text);
			f_value_check();
		}
	}

	/// <summary>
	/// キー押下対応(ビープ音消し)
	/// </summary>
	/// <remarks></remarks>
	private void txtAccessModeValue_KeyPress(object sender, KeyPressEventArgs e)
	{
		if (e.KeyChar == '\r') {
			e.Handled = true;
		}
	}

	//***********************************
	//　アクセス権状態表示
	//***********************************
	private void f_value_check()
	{
		m_settingBoxes = true;
		this.txtAccessModeValue.Text = strMode;
		this.txtAccessModeChmod.Text = strChmod;

		// An empty symbolic string clears every box. Otherwise positions 0–8 are read as owner,
		// group and other r/w/x, so a non-empty strChmod needs at least nine characters or
		// Substring throws.
		if (strChmod == string.Empty) {
			this.chkUsrR.Checked = false;
			this.chkUsrW.Checked = false;
			this.chkUsrX.Checked = false;
			this.chkGrpR.Checked = false;
			this.chkGrpW.Checked = false;
			this.chkGrpX.Checked = false;
			this.chkAllR.Checked = false;
			this.chkAllW.Checked = false;
			this.chkAllX.Checked = false;

		} else {
			if (strChmod.Substring(0, 1) == "r") {
				this.chkUsrR.Checked = true;
			} else {
				this.chkUsrR.Checked = false;
			}
			if (strChmod.Substring(1, 1) == "w") {
				this.chkUsrW.Checked = true;
			} else {
				this.chkUsrW.Checked = false;
			}
			if (strChmod.Substring(2, 1) == "x") {
				this.chkUsrX.Checked = true;
			} else {
				this.chkUsrX.Checked = false;
			}
			if (strChmod.Substring(3, 1) == "r") {
				this.chkGrpR.Checked = true;
			} else {
				this.chkGrpR.Checked = false;
			}
			if (strChmod.Substring(4, 1) == "w") {
				this.chkGrpW.Checked = true;
			} else {
				this.chkGrpW.Checked = false;
			}
			if (strChmod.Substring(5, 1) == "x") {
				this.chkGrpX.Checked = true;
			} else {
				this.chkGrpX.Checked = false;
			}
			if (strChmod.Substring(6, 1) == "r") {
				this.chkAllR.Checked = true;
			} else {
				this.chkAllR.Checked = false;
			}
			if (strChmod.Substring(7, 1) == "w") {
				this.chkAllW.Checked = true;
			} else {
				this.chkAllW.Checked = false;
			}
			if (strChmod.Substring(8, 1) == "x") {
				this.chkAllX.Checked = true;
			} else {
				this.chkAllX.Checked = false;
			}
		}
		m_settingBoxes = false;
	}

	/// <summary>
	/// Modeからアクセス権を算出する
	/// </summary>
	/// <param name="sMode"></param>
	/// <remarks></remarks>
	private void Mode_and_chmod(string sMode)
	{
		ModeConverter chm = new ModeConverter(sMode);
		strMode = chm.getMode();
		strChmod = chm.getChmod();
	}

	/// <summary>
	/// モードの値をチェックボックスから算出する
	/// </summary>
	/// <remarks></remarks>
	private void f_value_calc()
	{
		int wWork;
		wWork = 0;

		if (chkUsrR.Checked) {
			wWork += (int)chkUsrR.Tag;
		}
		if (chkUsrW.Checked) {
			wWork += (int)chkUsrW.Tag;
		}
		if (chkUsrX.Checked) {
			wWork += (int)chkUsrX.Tag;
		}
		if (chkGrpR.Checked) {
			wWork += (int)chkGrpR.Tag;
		}
		if (chkGrpW.Checked) {
			wWork += (int)chkGrpW.Tag;
		}
		if (chkGrpX.Checked) {
			wWork += (int)chkGrpX.Tag;
		}
		if (chkAllR.Checked) {
			wWork += (int)chkAllR.Tag;
		}
		if (chkAllW.Checked) {
			wWork += (int)chkAllW.Tag;
		}
		if (chkAllX.Checked) {
			wWork += (int)chkAllX.Tag;
		}

		// The sum is decimal, with each digit standing for one class. It is formatted with no
		// padding, so group read plus other read (40+4) gives "44", not "044".
		strMode = wWork.ToString("0");
		// 文字列取得
		ModeConverter chm = new ModeConverter(strMode);
		// The new digit string goes back through ModeConverter, the same converter used for typed
		// input, so strChmod is derived the same way on both paths.
		strChmod = chm.getChmod();
	}

	protected override void Dispose(bool disposing)
	{
		// Releases the designer's components container before the base form's own cleanup.
		if (disposing && (components != null)) {
			components.Dispose();
		}
		base.Dispose(disposing);
	}

}
