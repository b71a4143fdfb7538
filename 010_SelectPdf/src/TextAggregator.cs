/*
 * Joins the text of the contained items in their order in syc, skipping items that are not
 * INamedStatement; an empty container yields an empty string.
 */
using System.Text;

internal sealed class TextAggregator : Container, INamedStatement, IStatementSource
{
	public string GetText()
	{
		StringBuilder sb = new StringBuilder();
		foreach (IStatementSource item in syc)
		{
			if (!(item is INamedStatement))
			{
				continue;
			}
			sb.Append(((INamedStatement) item).GetText());
		}
		return sb.ToString();
	}
}
