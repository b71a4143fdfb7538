/// <summary>
/// Mutable holder for one script location: its function name, script id, URL, and line and column
/// numbers. The properties store whatever they are given without checks, so unset strings stay null
/// and unset numbers stay 0.
/// </summary>
internal sealed class ScriptFrameInfo
{
	private string functionName;

	private string scriptId;

	private string url;

	private int lineNumber;

	private int columnNumber;

	public string FunctionName
	{
		get
		{
			ScriptFrameInfo frame = this;
			return frame.functionName;
		}
		set
		{
			this.functionName = value;
		}
	}

	public string ScriptId
	{
		get
		{
			ScriptFrameInfo frame = this;
			return frame.scriptId;
		}
		set
		{
			this.scriptId = value;
		}
	}

	public string Url
	{
		get
		{
			ScriptFrameInfo frame = this;
			return frame.url;
		}
		set
		{
			this.url = value;
		}
	}

	public int LineNumber
	{
		get
		{
			ScriptFrameInfo frame = this;
			return frame.lineNumber;
		}
		set
		{
			this.lineNumber = value;
		}
	}

	public int ColumnNumber
	{
		get
		{
			ScriptFrameInfo frame = this;
			return frame.columnNumber;
		}
		set
		{
			this.columnNumber = value;
		}
	}
}
