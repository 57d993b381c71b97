/*
 * Event arguments carrying one string, which is set at construction and read back through GetText.
 */
using System;

public sealed class TextEventArgs : EventArgs
{
	public TextEventArgs(string location)
	{
		text = location;
	}

	public string GetText()
	{
		return text;
	}

	private string text;
}
