/// <summary>
/// Builder with a fixed attribute kind; reads a query value and a default key from its store, and
/// WithKey writes that same key slot.
/// </summary>
public sealed class ExpressionBuilder : ElementBuilder
{
	public override AttributeKey GetKind3()
	{
		return AttributeKey.aetf;
	}

	public Value CreateQuery()
	{
		return lqq().tja(AttributeKey.aeuy);
	}

	public AttributeKey GetDefaultKey()
	{
		return lqq().aagx(AttributeKey.afav);
	}

	public ExpressionBuilder WithKey(AttributeKey key)
	{
		return (ExpressionBuilder)fuj(AttributeKey.afav, (Value)key);
	}
}
