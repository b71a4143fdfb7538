/// <summary>
/// Defines three static readonly layout levels: 0, 1 and 2. Because they are readonly fields rather
/// than constants, they cannot be used in switch labels.
/// </summary>
internal struct LayoutLevel
{
	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	public readonly static int LevelLow = 0;

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	public readonly static int LevelMedium = 1;

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	public readonly static int LevelHigh = 2;
}
