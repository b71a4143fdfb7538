/// <summary>
/// Abstract base for a rule set giving a size, rule nodes and a point test; the other hooks default
/// to zero or false.
/// </summary>
internal abstract class SchemaBase
{
	internal abstract int GetSize();

	internal abstract Node2[] GetRules();

	internal abstract bool Matches(int x, int y);

	internal virtual int GetOffset()
	{
		return 0;
	}

	internal virtual int GetLimit()
	{
		return 0;
	}

	internal virtual bool MatchesDefault(int x, int y)
	{
		return false;
	}

	internal virtual bool MatchesAlternate(int x, int y)
	{
		return false;
	}
}
