using System;
using System.Text.RegularExpressions;

/// <summary>
/// アクセス権の数値（0～777）と文字列（"rw-rw-rw-"）の相互変換
/// </summary>
/// <remarks>Input in neither form leaves both values empty.</remarks>
internal sealed class ModeConverter
{

	private string strMode = string.Empty;
	private string strChmod = string.Empty;

	public ModeConverter(string sMode)
	{
		if (string.IsNullOrEmpty(sMode)) {
			return;
		}
		sMode = sMode.Trim().ToLower();

		if (Regex.IsMatch(sMode, "^[0-7]{1,3}$")) {
			int wWork = Convert.ToInt32(sMode, 8);
			strMode = sMode;
			strChmod = string.Empty;
			for (int i = 8; i >= 0; i--) {
				strChmod += ((wWork >> i) & 1) == 0 ? "-" : "rwx".Substring(2 - i % 3, 1);
			}
		} else if (Regex.IsMatch(sMode, "^[-r][-w][-x][-r][-w][-x][-r][-w][-x]$")) {
			int wWork = 0;
			for (int i = 0; i < 9; i++) {
				if (sMode.Substring(i, 1) != "-") {
					wWork += (4 >> (i % 3)) * (i < 3 ? 100 : i < 6 ? 10 : 1);
				}
			}
			strChmod = sMode;
			// Same "0" format as PermissionDialog.f_value_calc: at most three digits, no leading zeros.
			strMode = wWork.ToString("0");
		}
	}

	/// <summary>
	/// アクセス権コードの取得（0～777）
	/// </summary>
	public string getMode()
	{
		return strMode;
	}

	/// <summary>
	/// アクセス権の取得（"rw-rw-rw-"）
	/// </summary>
	public string getChmod()
	{
		return strChmod;
	}

}
