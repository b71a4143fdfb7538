/*
 * Stores a raw flag word and splits its two low bits into named entries; for example, 2 gives 0
 * and 1.
 */
using System.Runtime.CompilerServices;

internal sealed class TwoBitEncoder : ConfigStore
{
	internal override void SetFlags(int flags)
	{
		argf = flags;
		argg.Add(StringResolver.Decode(-75586332), flags & 1);
		argg.Add(StringResolver.Decode(-75608862), flags >> 1 & 1);
	}
}
