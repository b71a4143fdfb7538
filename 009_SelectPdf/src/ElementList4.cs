/*
 * Keeps DerEncodableBase elements in insertion order in an untyped list, with indexed reads, a
 * count and enumeration.
 */
using System;
using System.Collections;
using System.Diagnostics;

	internal sealed class ElementList4 : IEnumerable
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private IList items = new ArrayList();

		internal ElementList4(params DerEncodableBase[] elements)
		{
			AddRange(elements);
		}

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal DerEncodableBase this[int index]
		{
			get
			{
				// The cast holds because AddRange accepts only DerEncodableBase arrays; a bad
				// index throws from the ArrayList.
				return (DerEncodableBase)items[index];
			}
		}

		internal int GetCount()
		{
			return items.Count;
		}

		internal static ElementList4 FromEnumerable(IEnumerable source)
		{
			ElementList4 list = new ElementList4((DerEncodableBase[])Array.Empty<DerEncodableBase>());
			// Each item is cast as it is enumerated, so a non-DerEncodableBase item throws
			// InvalidCastException, while null items are kept.
			foreach (DerEncodableBase element in source)
			{
				list.AddRange(new DerEncodableBase[] { element });
			}
			return list;
		}

		internal void AddRange(DerEncodableBase[] elements)
		{
			foreach (DerEncodableBase element in elements)
			{
				items.Add(element);
			}
		}

		public IEnumerator GetEnumerator()
		{
			return items.GetEnumerator();
		}
	}
