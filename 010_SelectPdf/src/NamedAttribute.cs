/*
 * Name and label share the afav entry: WithName and WithLabel both set it and both getters read
 * it, so each setter replaces the other's value.
 */
using IO = System.IO;
sealed class NamedAttribute : ElementBuilder
{
	public override AttributeKey GetTypeId()
	{
		return AttributeKey.afjf;
	}
	public NamedAttribute WithName(AttributeKey name)
	{
		return (NamedAttribute) fuj(AttributeKey.afav, name);
	}
	public AttributeKey GetName()
	{
		return lqq().aagx(AttributeKey.afav);
	}
	public AttributeKey GetLabel2()
	{
		return lqq().aagx(AttributeKey.afav);
	}
	public NamedAttribute WithLabel(AttributeKey label)
	{
		return (NamedAttribute) fuj(AttributeKey.afav, label);
	}
}
