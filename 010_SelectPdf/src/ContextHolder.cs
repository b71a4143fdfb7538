/*
 * Base for holders of a ByteWriter2 given at construction; subclasses supply GetContext and
 * Release.
 */
using System;

internal abstract class ContextHolder
{
	private readonly ByteWriter2 writer;

	public abstract ByteWriter2 GetContext();

	public abstract void Release();

	internal ContextHolder(ByteWriter2 writer)
	{
		// A null writer is rejected here, so the stored field is never null.
		if (writer == null)
		{
			throw new ArgumentNullException(StringTable.qdu(-1703193178));
		}
		this.writer = writer;
	}
}
