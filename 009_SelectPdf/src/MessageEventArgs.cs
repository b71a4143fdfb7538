/*
 * Event data carrying a message that is fixed at construction and a detail that stays null until
 * SetDetail is called.
 */
using System;
public sealed class MessageEventArgs : System.EventArgs
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private string message;

	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private string detail;

	internal MessageEventArgs(string message)
	{
		this.message = message;
	}
	public string GetMessage()
	{
		return this.message;
	}
	public string GetDetail()
	{
		return this.detail;
	}
	public void SetDetail(string a)
	{
		this.detail = a;
	}
}
