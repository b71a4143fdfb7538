/*
 * Reads and writes a dash array and a name that sit in one nested entry of an annotation's
 * property dictionary. Every accessor looks up the same top-level key and resolves its value
 * through writer.WriteObject into a PropertyBag3. The dictionary is touched only when that key is
 * present. Writing the dash array refills the held ObjectArray2, attaches it under a nested key
 * and marks the properties dirty.
 */
using System;
using System.Drawing;

internal sealed class LineDashStyle : Annotation3
{
	private int[] dashArray;

	private DocumentWriter2 writer;

	private FileReference fileReference;

	/// <summary>
	/// Assigned by the second constructor and cleared and refilled in place by SetDashArray.
	/// </summary>
	private ObjectArray2 dashValues;

	internal LineDashStyle(PropertyBag3 properties, DocumentWriter2 documentWriter, RectangleF bounds, string fileName)
		: base(properties, documentWriter)
	{
		if (fileName == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75578834));
		}
		rqx(properties);
		writer = documentWriter;
		fileReference = new FileReference(fileName, true);
	}

	internal LineDashStyle(PropertyBag3 properties, DocumentWriter2 documentWriter, ObjectArray2 values, RectangleF bounds, string name)
		: base(properties, documentWriter)
	{
		if (name == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75578843));
		}
		rqx(properties);
		writer = documentWriter;
		SetArray(values);
	}

	public string GetName()
	{
		return ReadName();
	}

	/// <summary>
	/// Writes the name under the primary key, and also under the alternate key if that key already
	/// exists, so ReadName returns the new name whichever key it finds.
	/// </summary>
	public void SetName3(string name)
	{
		PropertyBag3 properties = GetProperties();
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75685348)))
		{
			properties = writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75685348))) as PropertyBag3;
			PropertyBag3 nested = writer.WriteObject(properties.GetValue(StringResolver.Decode(-75684969))) as PropertyBag3;
			nested.SetText(StringResolver.Decode(-75684969), name);
			if (nested.ContainsKey2(StringResolver.Decode(-75576959)))
			{
				nested.SetText(StringResolver.Decode(-75576959), name);
			}
			GetProperties().MarkDirty();
		}
	}

	private ObjectArray2 GetArray()
	{
		return dashValues;
	}

	private void SetArray(ObjectArray2 values)
	{
		dashValues = values;
	}

	public int[] GetDashArray()
	{
		return ReadDashArray();
	}

	public void SetDashArray(int[] values)
	{
		if (values == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75578832));
		}
		// This is a reference comparison, so passing the same array instance again writes nothing,
		// even if its contents changed.
		if (values == dashArray)
		{
			return;
		}
		dashArray = values;
		// Layout written: the first value minus one, a name, a parameter slot, then the second and
		// third values, so values needs at least three elements. For example, [5,2,3] is stored as
		// 4, name, slot, 2, 3, and ReadDashArray returns [5,0,2,3].
		GetArray().Clear();
		GetArray().Add(new NumericValue(values[0] - 1));
		GetArray().Add(new PdfName(StringResolver.Decode(-75577168)));
		GetArray().Add(new ParameterSlot());
		GetArray().Add(new NumericValue(values[1]));
		GetArray().Add(new NumericValue(values[2]));
		GetProperties();
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75685348)))
		{
			PropertyBag3 entry = writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75685348))) as PropertyBag3;
			// The old entry is removed before the array is set, so the key ends up holding the
			// current array.
			entry.Remove(StringResolver.Decode(-75684883));
			entry.SetEntry(StringResolver.Decode(-75684883), GetArray());
			GetProperties().MarkDirty();
		}
	}

	/// <summary>
	/// Returns an empty string when the top-level key is absent, and prefers the primary key over
	/// the alternate one.
	/// </summary>
	private string ReadName()
	{
		string result = string.Empty;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75685348)))
		{
			PropertyBag3 entry = writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75685348))) as PropertyBag3;
			PropertyBag3 nested = writer.WriteObject(entry.GetValue(StringResolver.Decode(-75684969))) as PropertyBag3;
			TextValue text = null;
			if (nested.ContainsKey2(StringResolver.Decode(-75684969)))
			{
				text = (nested.GetValue(StringResolver.Decode(-75684969)) as TextValue);
			}
			else if (nested.ContainsKey2(StringResolver.Decode(-75576959)))
			{
				text = (nested.GetValue(StringResolver.Decode(-75576959)) as TextValue);
			}
			result = text.acky().ToString();
		}
		return result;
	}

	/// <summary>
	/// The result has one slot fewer than the stored array because the single name is skipped.
	/// Numbers are copied, with one added back to the first, and each parameter slot becomes 0. The
	/// method returns null when the top-level key is absent.
	/// </summary>
	private int[] ReadDashArray()
	{
		int index = 0;
		int[] result = null;
		if (GetProperties().ContainsKey2(StringResolver.Decode(-75685348)))
		{
			ObjectArray2 values = DocumentWriter2.UnwrapIndirect((writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75685348))) as PropertyBag3).GetValue(StringResolver.Decode(-75684883))) as ObjectArray2;
			result = new int[values.GetCount() - 1];
			foreach (object current in values)
			{
				if (current is NumericValue)
				{
					if (index == 0)
					{
						result[index] = (current as NumericValue).IntValue() + 1;
						index++;
					}
					else
					{
						result[index] = (current as NumericValue).IntValue();
						index++;
					}
				}
				else if (current is ParameterSlot)
				{
					result[index] = 0;
					index++;
				}
			}
		}
		return result;
	}
}
