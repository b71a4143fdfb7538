/*
 * Record of fixed length 2 holding a Target entry. Its override of __n459fa1db1495448beadd7e19
 * adds Target, wrapped in a WrappedSource, under a resolved name.
 */
using System.Diagnostics;
using System.Runtime.CompilerServices;

internal sealed class TargetBinding : RecordBase
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static readonly int EntryLength = 2;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private TypedEntry target;

	public TypedEntry Target()
	{
		return this.target;
	}

	public void Target(TypedEntry value)
	{
		if (!object.ReferenceEquals(this.target, value))
		{
			this.target = value;
		}
	}

	[SpecialName]
	protected override int GetLength()
	{
		return TargetBinding.EntryLength;
	}

	/// <summary>
	/// Runs the base step first, and adds the item only when the name is absent, so an existing
	/// item is kept.
	/// </summary>
	protected override void __n459fa1db1495448beadd7e19()
	{
		base.__n459fa1db1495448beadd7e19();
		if (!this.ContainsName(StringResolver.Decode(-75622490)))
		{
			WrappedSource value = new WrappedSource(this.Target());
			this.AddNamedItem(StringResolver.Decode(-75622490), value);
		}
	}
}
