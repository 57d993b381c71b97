/*
 * Tests PermissionDialog by reading its check boxes and text boxes. Ticked turns the nine boxes
 * into a 0/1 string ordered owner, group, other, each read, write, execute, which matches the
 * symbolic form: rw-r--r-- gives 110100100. The tests cover starting from either form, ticking a
 * box, typing a number, and closing with OK or Cancel.
 */
using System.Linq;
using System.Windows.Forms;
using Xunit;

// PermissionDialog shown under Xvfb; boxes are found by their group and label, as a user sees them.
public class PermissionDialogTests
{
	static CheckBox Box(Form dlg, string group, string label)
	{
		// First throws when no group box or check box has the given caption, which fails the test.
		GroupBox g = dlg.Controls.OfType<GroupBox>().First(c => c.Text == group);
		return g.Controls.OfType<CheckBox>().First(c => c.Text == label);
	}

	static string Ticked(Form dlg)
	{
		return string.Concat(new[] { "所有者", "組", "その他" }.SelectMany(g =>
			new[] { "読取", "書込み", "実行権" }.Select(l => Box(dlg, g, l).Checked ? "1" : "0")));
	}

	static TextBox Field(Form dlg, string name)
	{
		// Find with true also searches nested controls; indexing [0] throws if no control has that
		// name.
		return (TextBox)dlg.Controls.Find(name, true)[0];
	}

	[Theory]
	[InlineData("rw-r--r--", "644", "rw-r--r--", "110100100")]
	[InlineData("751", "751", "rwxr-x--x", "111101001")]
	public void PermissionAsTextOrNumberTicksTheBoxesUnderTheirLabels(string given, string octal, string symbolic, string ticked)
	{
		using (PermissionDialog dlg = new PermissionDialog(given)) {
			dlg.Show();
			Assert.Equal(ticked, Ticked(dlg));
			Assert.Equal(octal, Field(dlg, "txtAccessModeValue").Text);
			Assert.Equal(symbolic, Field(dlg, "txtAccessModeChmod").Text);
		}
	}

	[Fact]
	public void TickingABoxUpdatesBothForms()
	{
		using (PermissionDialog dlg = new PermissionDialog("rw-r--r--")) {
			dlg.Show();
			// Starting from 644, adding owner execute gives 744 and removing other read gives 740,
			// which is rwxr-----.
			Box(dlg, "所有者", "実行権").Checked = true;
			Box(dlg, "その他", "読取").Checked = false;
			Assert.Equal("740", dlg.GetOctalValue());
			Assert.Equal("rwxr-----", dlg.GetSymbolicValue());
			Assert.Equal("740", Field(dlg, "txtAccessModeValue").Text);
			Assert.Equal("rwxr-----", Field(dlg, "txtAccessModeChmod").Text);
		}
	}

	[Theory]
	[InlineData("640", "640", "rw-r-----", "110100000")]
	[InlineData("8", "", "", "000000000")]
	public void TypedNumberIsAppliedWhenTheBoxIsLeft(string typed, string octal, string symbolic, string ticked)
	{
		using (PermissionDialog dlg = new PermissionDialog("rw-r--r--")) {
			dlg.Show();
			TextBox value = Field(dlg, "txtAccessModeValue");
			// Focus moves from the value box to OK, and DoEvents processes the pending events, so
			// the typed number is applied when the box is left. "8" is not octal, so both forms
			// come out empty and every box is cleared.
			value.Focus();
			value.Text = typed;
			dlg.Controls.Find("cmdOK", true)[0].Focus();
			Application.DoEvents();
			Assert.Equal(ticked, Ticked(dlg));
			Assert.Equal(octal, dlg.GetOctalValue());
			Assert.Equal(symbolic, Field(dlg, "txtAccessModeChmod").Text);
		}
	}

	// Cancel changes no value of the caller's: it sees DialogResult.Cancel and keeps its own, as the example does.
	[Theory]
	[InlineData("cmdOK", DialogResult.OK)]
	[InlineData("cmdCancel", DialogResult.Cancel)]
	public void OkAndCancelCloseTheDialogWithTheirResult(string button, DialogResult result)
	{
		using (PermissionDialog dlg = new PermissionDialog("644")) {
			// The Shown handler runs inside the modal loop. It ticks group write, turning 644 into
			// 664, then clicks the button so ShowDialog returns.
			dlg.Shown += (s, e) => {
				Box(dlg, "組", "書込み").Checked = true;
				((Button)dlg.Controls.Find(button, true)[0]).PerformClick();
			};
			Assert.Equal(result, dlg.ShowDialog());
			// Cancel still leaves 664 in the dialog; only the returned result tells the caller
			// whether to use it.
			Assert.Equal("664", dlg.GetOctalValue());
			Assert.Equal("rw-rw-r--", dlg.GetSymbolicValue());
		}
	}
}
