using System;

/// <summary>
/// Event arguments carrying an array of tool definitions, settable only during initialization.
/// </summary>
internal sealed class ToolListEventArgs : EventArgs
{
    private readonly ToolDefinition[] tools;

    public ToolDefinition[] Tools
    {
        get => this.tools;
        init => this.tools = value;
    }
}
