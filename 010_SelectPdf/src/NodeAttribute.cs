/*
 * Exposes four typed entries of a node attribute whose Category is fixed at afkv: two text values,
 * an enabled flag and a category key. Getters read through lqq() with the aagx, aagy or aagz
 * lookups, and setters store through fuj.
 */
using System;

internal sealed class NodeAttribute : ElementBuilder
{
	public override AttributeKey Category()
	{
		return AttributeKey.afkv;
	}

	public TextValue GetLabel3()
	{
		NodeAttribute self = this;
		TextValue result = self.lqq().aagy(AttributeKey.afjl);
		return result;
	}

	public NodeAttribute SetHint(TextValue value)
	{
		NodeAttribute self = this;
		AttributeKey key = AttributeKey.afjm;
		TextValue entry = value;
		// The cast needs fuj to return a NodeAttribute, which lets setters chain; any other return
		// type throws InvalidCastException.
		NodeAttribute result = (NodeAttribute)self.fuj(key, entry);
		return result;
	}

	public TextValue GetHint()
	{
		NodeAttribute self = this;
		TextValue result = self.lqq().aagy(AttributeKey.afjm);
		return result;
	}

	public NodeAttribute SetLabel(TextValue value)
	{
		NodeAttribute self = this;
		AttributeKey key = AttributeKey.afjl;
		TextValue entry = value;
		NodeAttribute result = (NodeAttribute)self.fuj(key, entry);
		return result;
	}

	public bool IsEnabled()
	{
		BooleanValue expected = BooleanValue.pko;
		NodeAttribute self = this;
		// True only when the stored value equals BooleanValue.pko; SetEnabled stores values made
		// by BooleanValue.pku.
		bool result = expected.Equals(self.lqq().aagz(AttributeKey.afck));
		return result;
	}

	public NodeAttribute SetEnabled(bool enabled)
	{
		NodeAttribute self = this;
		AttributeKey key = AttributeKey.afck;
		bool flag = enabled;
		NodeAttribute result = (NodeAttribute)self.fuj(key, BooleanValue.pku(flag));
		return result;
	}

	public AttributeKey GetCategory()
	{
		NodeAttribute self = this;
		AttributeKey result = self.lqq().aagx(AttributeKey.afav);
		return result;
	}

	public NodeAttribute SetCategory(AttributeKey category)
	{
		NodeAttribute self = this;
		AttributeKey key = AttributeKey.afav;
		AttributeKey entry = category;
		NodeAttribute result = (NodeAttribute)self.fuj(key, entry);
		return result;
	}
}
