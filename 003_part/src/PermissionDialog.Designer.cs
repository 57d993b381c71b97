using System;
using System.Windows.Forms;

partial class PermissionDialog : System.Windows.Forms.Form {

	/// <summary>
	/// 必要なデザイナ変数です。
	/// </summary>
	private System.ComponentModel.IContainer components = null;

	/// <summary>
	/// Windows フォーム デザイナ サポートに必要なメソッドです。
	/// このメソッドの内容をコード エディタで変更しないでください。
	/// </summary>
	private void InitializeComponent()
	{
		this.fraUsrGrp = new System.Windows.Forms.GroupBox();
		this.chkUsrR = new System.Windows.Forms.CheckBox();
		this.chkUsrW = new System.Windows.Forms.CheckBox();
		this.chkUsrX = new System.Windows.Forms.CheckBox();
		this.fraGrpGrp = new System.Windows.Forms.GroupBox();
		this.chkGrpR = new System.Windows.Forms.CheckBox();
		this.chkGrpW = new System.Windows.Forms.CheckBox();
		this.chkGrpX = new System.Windows.Forms.CheckBox();
		this.fraAllGrp = new System.Windows.Forms.GroupBox();
		this.chkAllR = new System.Windows.Forms.CheckBox();
		this.chkAllW = new System.Windows.Forms.CheckBox();
		this.chkAllX = new System.Windows.Forms.CheckBox();
		this.txtAccessModeValue = new System.Windows.Forms.TextBox();
		this.cmdOK = new System.Windows.Forms.Button();
		this.cmdCancel = new System.Windows.Forms.Button();
		this.Label3 = new System.Windows.Forms.Label();
		this.txtAccessModeChmod = new System.Windows.Forms.TextBox();
		this.Label4 = new System.Windows.Forms.Label();
		this.fraUsrGrp.SuspendLayout();
		this.fraGrpGrp.SuspendLayout();
		this.fraAllGrp.SuspendLayout();
		this.SuspendLayout();
		// 
		// fraUsrGrp
		// 
		this.fraUsrGrp.Controls.Add(this.chkUsrR);
		this.fraUsrGrp.Controls.Add(this.chkUsrW);
		this.fraUsrGrp.Controls.Add(this.chkUsrX);
		this.fraUsrGrp.Location = new System.Drawing.Point(15, 15);
		this.fraUsrGrp.Name = "fraUsrGrp";
		this.fraUsrGrp.Size = new System.Drawing.Size(100, 90);
		this.fraUsrGrp.TabIndex = 0;
		this.fraUsrGrp.TabStop = false;
		this.fraUsrGrp.Text = "所有者";
		// 
		// chkUsrR
		// 
		this.chkUsrR.AutoSize = true;
		this.chkUsrR.Location = new System.Drawing.Point(15, 60);
		this.chkUsrR.Name = "chkUsrR";
		this.chkUsrR.Size = new System.Drawing.Size(48, 16);
		this.chkUsrR.TabIndex = 2;
		this.chkUsrR.Text = "読取";
		this.chkUsrR.UseVisualStyleBackColor = true;
		this.chkUsrR.CheckedChanged += new System.EventHandler(this.f_Check_CheckedChenged);
		// 
		// chkUsrW
		// 
		this.chkUsrW.AutoSize = true;
		this.chkUsrW.Location = new System.Drawing.Point(15, 40);
		this.chkUsrW.Name = "chkUsrW";
		this.chkUsrW.Size = new System.Drawing.Size(68, 16);
		this.chkUsrW.TabIndex = 1;
		this.chkUsrW.Text = "書込み";
		this.chkUsrW.UseVisualStyleBackColor = true;
		this.chkUsrW.CheckedChanged += new System.EventHandler(this.f_Check_CheckedChenged);
		// 
		// chkUsrX
		// 
		this.chkUsrX.AutoSize = true;
		this.chkUsrX.Location = new System.Drawing.Point(15, 20);
		this.chkUsrX.Name = "chkUsrX";
		this.chkUsrX.Size = new System.Drawing.Size(68, 16);
		this.chkUsrX.TabIndex = 0;
		this.chkUsrX.Text = "実行権";
		this.chkUsrX.UseVisualStyleBackColor = true;
		this.chkUsrX.CheckedChanged += new System.EventHandler(this.f_Check_CheckedChenged);
		// 
		// fraGrpGrp
		// 
		this.fraGrpGrp.Controls.Add(this.chkGrpR);
		this.fraGrpGrp.Controls.Add(this.chkGrpW);
		this.fraGrpGrp.Controls.Add(this.chkGrpX);
		this.fraGrpGrp.Location = new System.Drawing.Point(125, 15);
		this.fraGrpGrp.Name = "fraGrpGrp";
		this.fraGrpGrp.Size = new System.Drawing.Size(100, 90);
		this.fraGrpGrp.TabIndex = 1;
		this.fraGrpGrp.TabStop = false;
		this.fraGrpGrp.Text = "組";
		// 
		// chkGrpR
		// 
		this.chkGrpR.AutoSize = true;
		this.chkGrpR.Location = new System.Drawing.Point(15, 60);
		this.chkGrpR.Name = "chkGrpR";
		this.chkGrpR.Size = new System.Drawing.Size(48, 16);
		this.chkGrpR.TabIndex = 2;
		this.chkGrpR.Text = "読取";
		this.chkGrpR.UseVisualStyleBackColor = true;
		this.chkGrpR.CheckedChanged += new System.EventHandler(this.f_Check_CheckedChenged);
		// 
		// chkGrpW
		// 
		this.chkGrpW.AutoSize = true;
		this.chkGrpW.Location = new System.Drawing.Point(15, 40);
		this.chkGrpW.Name = "chkGrpW";
		this.chkGrpW.Size = new System.Drawing.Size(68, 16);
		this.chkGrpW.TabIndex = 1;
		this.chkGrpW.Text = "書込み";
		this.chkGrpW.UseVisualStyleBackColor = true;
		this.chkGrpW.CheckedChanged += new System.EventHandler(this.f_Check_CheckedChenged);
		// 
		// chkGrpX
		// 
		this.chkGrpX.AutoSize = true;
		this.chkGrpX.Location = new System.Drawing.Point(15, 20);
		this.chkGrpX.Name = "chkGrpX";
		this.chkGrpX.Size = new System.Drawing.Size(68, 16);
		this.chkGrpX.TabIndex = 0;
		this.chkGrpX.Text = "実行権";
		this.chkGrpX.UseVisualStyleBackColor = true;
		this.chkGrpX.CheckedChanged += new System.EventHandler(this.f_Check_CheckedChenged);
		// 
		// fraAllGrp
		// 
		this.fraAllGrp.Controls.Add(this.chkAllR);
		this.fraAllGrp.Controls.Add(this.chkAllW);
		this.fraAllGrp.Controls.Add(this.chkAllX);
		this.fraAllGrp.Location = new System.Drawing.Point(235, 15);
		this.fraAllGrp.Name = "fraAllGrp";
		this.fraAllGrp.Size = new System.Drawing.Size(100, 90);
		this.fraAllGrp.TabIndex = 2;
		this.fraAllGrp.TabStop = false;
		this.fraAllGrp.Text = "その他";
		// 
		// chkAllR
		// 
		this.chkAllR.AutoSize = true;
		this.chkAllR.Location = new System.Drawing.Point(15, 60);
		this.chkAllR.Name = "chkAllR";
		this.chkAllR.Size = new System.Drawing.Size(48, 16);
		this.chkAllR.TabIndex = 2;
		this.chkAllR.Text = "読取";
		this.chkAllR.UseVisualStyleBackColor = true;
		this.chkAllR.CheckedChanged += new System.EventHandler(this.f_Check_CheckedChenged);
		// 
		// chkAllW
		// 
		this.chkAllW.AutoSize = true;
		this.chkAllW.Location = new System.Drawing.Point(15, 40);
		this.chkAllW.Name = "chkAllW";
		this.chkAllW.Size = new System.Drawing.Size(68, 16);
		this.chkAllW.TabIndex = 1;
		this.chkAllW.Text = "書込み";
		this.chkAllW.UseVisualStyleBackColor = true;
		this.chkAllW.CheckedChanged += new System.EventHandler(this.f_Check_CheckedChenged);
		// 
		// chkAllX
		// 
		this.chkAllX.AutoSize = true;
		this.chkAllX.Location = new System.Drawing.Point(15, 20);
		this.chkAllX.Name = "chkAllX";
		this.chkAllX.Size = new System.Drawing.Size(68, 16);
		this.chkAllX.TabIndex = 0;
		this.chkAllX.Text = "実行権";
		this.chkAllX.UseVisualStyleBackColor = true;
		this.chkAllX.CheckedChanged += new System.EventHandler(this.f_Check_CheckedChenged);
		// 
		// txtAccessModeValue
		// 
		this.txtAccessModeValue.ImeMode = System.Windows.Forms.ImeMode.Disable;
		this.txtAccessModeValue.Location = new System.Drawing.Point(285, 120);
		this.txtAccessModeValue.MaxLength = 3;
		this.txtAccessModeValue.Name = "txtAccessModeValue";
		this.txtAccessModeValue.Size = new System.Drawing.Size(50, 19);
		this.txtAccessModeValue.TabIndex = 6;
		this.txtAccessModeValue.Text = "0";
		this.txtAccessModeValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
		this.txtAccessModeValue.Enter += new System.EventHandler(this.txtAccessModeValue_Enter);
		this.txtAccessModeValue.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtAccessModeValue_KeyDown);
		this.txtAccessModeValue.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtAccessModeValue_KeyPress);
		this.txtAccessModeValue.Leave += new System.EventHandler(this.txtAccessModeValue_Leave);
		// 
		// cmdOK
		// 
		this.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK;
		this.cmdOK.Location = new System.Drawing.Point(181, 153);
		this.cmdOK.Name = "cmdOK";
		this.cmdOK.Size = new System.Drawing.Size(75, 23);
		this.cmdOK.TabIndex = 7;
		this.cmdOK.Text = "OK";
		this.cmdOK.UseVisualStyleBackColor = true;
		// 
		// cmdCancel
		// 
		this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
		this.cmdCancel.Location = new System.Drawing.Point(262, 153);
		this.cmdCancel.Name = "cmdCancel";
		this.cmdCancel.Size = new System.Drawing.Size(75, 23);
		this.cmdCancel.TabIndex = 8;
		this.cmdCancel.Text = "キャンセル";
		this.cmdCancel.UseVisualStyleBackColor = true;
		// 
		// Label3
		// 
		this.Label3.Location = new System.Drawing.Point(225, 123);
		this.Label3.Name = "Label3";
		this.Label3.Size = new System.Drawing.Size(55, 12);
		this.Label3.TabIndex = 5;
		this.Label3.Text = "アクセス権";
		// 
		// txtAccessModeChmod
		// 
		this.txtAccessModeChmod.ImeMode = System.Windows.Forms.ImeMode.Disable;
		this.txtAccessModeChmod.Location = new System.Drawing.Point(130, 120);
		this.txtAccessModeChmod.MaxLength = 9;
		this.txtAccessModeChmod.Name = "txtAccessModeChmod";
		this.txtAccessModeChmod.ReadOnly = true;
		this.txtAccessModeChmod.Size = new System.Drawing.Size(80, 19);
		this.txtAccessModeChmod.TabIndex = 4;
		this.txtAccessModeChmod.Text = "---------";
		this.txtAccessModeChmod.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
		// 
		// Label4
		// 
		this.Label4.Location = new System.Drawing.Point(60, 123);
		this.Label4.Name = "Label4";
		this.Label4.Size = new System.Drawing.Size(65, 12);
		this.Label4.TabIndex = 3;
		this.Label4.Text = "アクセス権コード";
		// 
		// PermissionDialog
		// 
		this.AcceptButton = this.cmdOK;
		this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
		this.CancelButton = this.cmdCancel;
		this.ClientSize = new System.Drawing.Size(349, 188);
		this.ControlBox = false;
		this.Controls.Add(this.Label4);
		this.Controls.Add(this.Label3);
		this.Controls.Add(this.cmdCancel);
		this.Controls.Add(this.cmdOK);
		this.Controls.Add(this.txtAccessModeChmod);
		this.Controls.Add(this.txtAccessModeValue);
		this.Controls.Add(this.fraAllGrp);
		this.Controls.Add(this.fraGrpGrp);
		this.Controls.Add(this.fraUsrGrp);
		this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
		this.MaximizeBox = false;
		this.MinimizeBox = false;
		this.Name = "アクセス権_設定";
		this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
		this.Text = "アクセス権設定";
		this.Load += new System.EventHandler(this.PermissionDialog_Load);
		this.fraUsrGrp.ResumeLayout(false);
		this.fraUsrGrp.PerformLayout();
		this.fraGrpGrp.ResumeLayout(false);
		this.fraGrpGrp.PerformLayout();
		this.fraAllGrp.ResumeLayout(false);
		this.fraAllGrp.PerformLayout();
		this.ResumeLayout(false);
		this.PerformLayout();

	}

	private System.Windows.Forms.GroupBox fraUsrGrp;
	private System.Windows.Forms.CheckBox chkUsrR;
	private System.Windows.Forms.CheckBox chkUsrW;
	private System.Windows.Forms.CheckBox chkUsrX;
	private System.Windows.Forms.GroupBox fraGrpGrp;
	private System.Windows.Forms.CheckBox chkGrpR;
	private System.Windows.Forms.CheckBox chkGrpW;
	private System.Windows.Forms.CheckBox chkGrpX;
	private System.Windows.Forms.GroupBox fraAllGrp;
	private System.Windows.Forms.CheckBox chkAllR;
	private System.Windows.Forms.CheckBox chkAllW;
	private System.Windows.Forms.CheckBox chkAllX;
	private System.Windows.Forms.TextBox txtAccessModeValue;
	private System.Windows.Forms.Button cmdOK;
	private System.Windows.Forms.Button cmdCancel;
	private System.Windows.Forms.Label Label3;
	private System.Windows.Forms.TextBox txtAccessModeChmod;
	private System.Windows.Forms.Label Label4;
}
