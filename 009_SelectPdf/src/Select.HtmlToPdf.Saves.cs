/*
 * Stores a script's source text in a plain read-write property and keeps null as given.
 */
using System.Runtime.CompilerServices;

#region body
internal sealed class ScriptHolder
{
	private string _scriptSource;

	public string ScriptSource
	{
		get { return _scriptSource; }
		set { _scriptSource = value; }
	}
}
#endregion
