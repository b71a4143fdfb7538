/// <summary>
/// PairSecond holds a provider value taken from the source, and PairFirst holds a value computed
/// from it in the same context; SetSource must be called before BuildPair.
/// </summary>
internal sealed class PairBuilder : IModelSink
{
private ISource source;

public void SetSource(IPairSource pairSource)
{
source = (ISource)pairSource;
}

public KeyPair BuildPair()
{
Provider provider = Provider.vzr;
DefaultContext context = source.stl();
BigNumber value = provider.vzs(context, source.adgt());
return new KeyPair(new PairFirst(provider.vzs(context, value), context), new PairSecond(value, context));
}
}
