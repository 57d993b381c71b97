using System;
using System.Windows.Forms;

// Shows PermissionDialog on the permission given on the command line ("rw-r--r--" or "644")
// and prints what the user set.
static class Program
{
	[STAThread]
	static int Main(string[] args)
	{
		string permission = args.Length > 0 ? args[0] : "rw-r--r--";
		using (PermissionDialog dlg = new PermissionDialog(permission)) {
			Console.WriteLine("shown: " + dlg.GetOctalValue() + " " + dlg.GetSymbolicValue());
			if (dlg.ShowDialog() == DialogResult.OK) {
				Console.WriteLine("OK: " + dlg.GetOctalValue() + " " + dlg.GetSymbolicValue());
			} else {
				Console.WriteLine("Cancel: nothing changed, still " + permission);
			}
		}
		return 0;
	}
}
