/// <summary>
/// Refill points the buffer at Source's qyc array, with qyd remaining.
/// </summary>
internal sealed class StaticTableReader : MarkerWriter
{
	public override void Refill()
	{
		SetBuffer(Source.qyc, Source.qyd);
	}
}
