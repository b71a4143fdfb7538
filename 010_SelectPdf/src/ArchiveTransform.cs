/*
 * Base for transforms that encrypt attribute data. The default output stream is a
 * CappedMemoryStream, limited to the budget's soft limit only when that budget is scoped.
 */
using System.IO;

internal abstract class ArchiveTransform : ICipherTransform
{
	public abstract byte[] Encrypt(byte[] data, AttributeKey key, Value value, AttributeSet attributes);

	public virtual MemoryStream CreateOutputStream(AttributeSet attributes)
	{
		CappedMemoryStream stream = new CappedMemoryStream();
		ResourceBudget budget = null;
		if (attributes.adqh() != null)
		{
			budget = attributes.adqh().iji().hvk;
		}
		else
		{
			budget = new ResourceBudget();
		}
		if (budget != null && budget.IsScoped)
		{
			stream.SetCapacityLimit(budget.GetSoftLimit());
		}
		return stream;
	}
}
