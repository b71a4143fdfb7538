/*
 * An attribute that attaches an integer value to enum types, a scroll option, and a holder for
 * call-stack frames.
 */
#nullable disable
using System;

/// <summary>
/// Only enum declarations can carry this attribute, and the compiler rejects it on any other
/// target.
/// </summary>
[AttributeUsage(AttributeTargets.Enum)]
internal sealed class EnumValueAttribute : Attribute
{
	public EnumValueAttribute(int value)
	{
		Value = value;
	}

	public int Value { get; }
}

internal sealed class ScrollOptions : ProtocolCommandParams
{
	public ScrollOptions()
	{
	}

	/// <summary>
	/// Defaults to true, so a new instance asks for scrolling unless it is set to false.
	/// </summary>
	public bool ScrollIntoView { get; set; } = true;
}

internal sealed class CallStackInfo
{
	public ScriptFrameInfo[] CallFrames { get; set; }
}
