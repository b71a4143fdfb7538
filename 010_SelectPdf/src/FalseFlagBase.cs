/// <summary>
/// Base for factories whose fvf always returns false; subclasses inherit that answer unless they
/// override it again.
/// </summary>
internal abstract class FalseFlagBase : ObjectFactory
{
	protected internal override bool fvf()
	{
		return false;
	}
}
