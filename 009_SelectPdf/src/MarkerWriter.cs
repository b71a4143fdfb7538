/*
 * Fills an input buffer from the PdmDecoder returned by Source.qyy on each Refill. When TryRefill
 * is called, it supplies the two-byte EndOfImageMarker and reports success.
 */
using System;

internal class MarkerWriter : InputBuffer
{
	protected CodecState Source;

	public MarkerWriter(CodecState source)
	{
		this.SetBuffer(null, 0);
		this.Source = source;
	}

	private static readonly byte[] EndOfImageMarker = new byte[]
	{
		byte.MaxValue,
		217
	};

	public override void Refill()
	{
		PdmDecoder decoder = this.Source.qyy();
		this.SetBuffer(decoder.Buffer, decoder.Remaining);
	}

	public override bool TryRefill()
	{
		this.SetBuffer(MarkerWriter.EndOfImageMarker, 2);
		return true;
	}
}
