/*
 * Finds values in a document that duplicate one another and hands them to a visitor for rewriting.
 * Validate collects values tagged by KeyTagMatcher, builds a duplicate map with FindDuplicates,
 * logs a message and stops when the map is empty, and otherwise logs the map's count before
 * walking the tree with a DictionaryVisitor over that map.
 */
using System.Collections.Generic;

internal sealed partial class DuplicateValidator : BuilderBase
{
	private static readonly IValidator keyValidator;

	private static readonly Matcher matcher;

	static DuplicateValidator()
	{
		keyValidator = new KeyTagMatcher();
		matcher = CreateMatcher();
	}

	/// <summary>
	/// Returns the first set in others that the shared matcher, built once with an
	/// AttributeNormalizer, reports as matching current; returns null when none match or the list
	/// is empty.
	/// </summary>
	private static AttributeSet FindMatch(AttributeSet current, IList<AttributeSet> others)
	{
		AttributeSet dft = null;
		using (IEnumerator<AttributeSet> enumerator = others.GetEnumerator())
		{
			while (enumerator.MoveNext())
			{
				AttributeSet current2 = enumerator.Current;
				dft = current2;
				if (!matcher.Matches(current, dft))
				{
					continue;
				}
				return dft;
			}
			return null;
		}
	}

	private static Matcher CreateMatcher()
	{
		List<IRenderer2> list = new List<IRenderer2>();
		list.Add(new AttributeNormalizer());
		return new Matcher(list);
	}

	protected internal override void Validate(Context document, ErrorLog log)
	{
		IList<Value> list = TreeWalker.Collect(document, keyValidator);
		IDictionary<Value, Value> dictionary = FindDuplicates(document, list);
		if (Checks.IsEmpty(dictionary))
		{
			log.Write(AccessLevel.Basic, StringTable.Get(-1702918023));
			return;
		}
		log.Write(AccessLevel.Basic, StringTable.Get(-1702918119), dictionary.Count);
		TreeWalker.Visit(document, new DictionaryVisitor(dictionary));
	}
}
