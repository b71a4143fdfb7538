/*
 * Plain property bags that carry a protocol log argument and a session message envelope with its
 * target details.
 */
#nullable disable
using System;

internal sealed class ObjectHolder
{
	public LogArgument Object { get; set; }
}

internal sealed class SessionEnvelope
{
	public string SessionId { get; set; }
	public string Message { get; set; }
	public string Stream { get; set; }
	public TargetDetails TargetInfo { get; set; }
}
