/*
 * Copies metadata between a document's attribute set and an embedded data store, in both
 * directions. ImportFromBytes loads a store from bytes and pushes each entry it finds into the
 * sink, skipping absent ones. ExportToDocument walks the sink's attributes and writes each
 * recognised key into the store. List-valued properties go through JoinItems on import and through
 * AddUniqueItem on export, with items addressed by 1-based index.
 */
using System.Text;

internal sealed class RecordCodec
{
	internal static void ImportFromBytes(byte[] array, Sink sink)
	{
		if (array != null)
		{
			// A RecordException ends the import silently; values already pushed to the sink stay
			// there, so a bad store can give a partial import.
			try
			{
				IDataStore store = SharedProvider.LoadFromBytes(array);
				IDocumentElement element = store.Append(StringTable.qdu(-1702935917), StringTable.qdu(-1703350166), StringTable.qdu(-1702938196), StringTable.qdu(-1702938196));
				if (element != null)
				{
					sink.tei(element.Label());
				}
				string text = JoinItems(store, StringTable.qdu(-1702935917), StringTable.qdu(-1702938180));
				if (text != null)
				{
					sink.tej(text);
				}
				// The single value that export writes alongside the aexu list is preferred here;
				// the joined list items are used only when that value is absent.
				IDocumentElement element2 = store.Write(StringTable.qdu(-1702938290), StringTable.qdu(-1702928030));
				if (element2 != null)
				{
					sink.tel(element2.Label());
				}
				else
				{
					string text2 = JoinItems(store, StringTable.qdu(-1702935917), StringTable.qdu(-1703350255));
					if (text2 != null)
					{
						sink.tel(text2);
					}
				}
				IDocumentElement element3 = store.Append(StringTable.qdu(-1702935917), StringTable.qdu(-1702938269), StringTable.qdu(-1702938196), StringTable.qdu(-1702938196));
				if (element3 != null)
				{
					sink.tek(element3.Label());
				}
				IDocumentElement element4 = store.Write(StringTable.qdu(-1702938255), StringTable.qdu(-1702938346));
				if (element4 != null)
				{
					sink.tem(element4.Label());
				}
				IDocumentElement element5 = store.Write(StringTable.qdu(-1702938290), StringTable.qdu(-1702926232));
				if (element5 != null)
				{
					sink.tei(AttributeKey.affi, new TextValue(element5.Label(), StringTable.qdu(-1703360842)));
				}
				IDocumentElement element6 = store.Write(StringTable.qdu(-1702938290), StringTable.qdu(-1702946974));
				if (element6 != null)
				{
					sink.tei(new AttributeKey(element6.Label()));
				}
			}
			catch (RecordException)
			{
			}
		}
	}

	internal static void ExportToDocument(Sink sink, IDataStore store)
	{
		AttributeSet attributes = sink.ter();
		if (attributes != null)
		{
			foreach (AttributeKey key in attributes.aagu())
			{
				Value value = attributes.tja(key);
				if (value == null)
				{
					continue;
				}
				string text = null;
				// Only text values and key values are exported; a null value or any other value
				// type leaves that attribute out.
				if (value.adqr())
				{
					text = ((TextValue)value).lrw();
				}
				else if (value.adqs())
				{
					text = ((AttributeKey)value).afpk();
				}
				else
				{
					continue;
				}
				if (AttributeKey.afli.Equals(key))
				{
					store.Append(StringTable.qdu(-1702935917), StringTable.qdu(-1703350166), StringTable.qdu(-1702938196), StringTable.qdu(-1702938196), text);
				}
				else if (AttributeKey.aelk.Equals(key))
				{
					// The text is split on a separator, and each part is trimmed. Blank parts are
					// skipped, and repeats are skipped by AddUniqueItem, which receives 1024 as
					// its flag value.
					string[] array = StringUtil.vcz(text, StringTable.qdu(-1702938332));
					for (int i = 0; i < array.Length; i++)
					{
						string text2 = array[i];
						if (text2.Trim().Length > 0)
						{
							AddUniqueItem(store, StringTable.qdu(-1702935917), StringTable.qdu(-1702938180), text2.Trim(), 1024);
						}
					}
				}
				else if (AttributeKey.afke.Equals(key))
				{
					store.Append(StringTable.qdu(-1702935917), StringTable.qdu(-1702938269), StringTable.qdu(-1702938196), StringTable.qdu(-1702938196), text);
				}
				else if (AttributeKey.aexu.Equals(key))
				{
					string[] array = StringUtil.vcz(text, StringTable.qdu(-1702938332));
					for (int i = 0; i < array.Length; i++)
					{
						string text2 = array[i];
						if (text2.Trim().Length > 0)
						{
							AddUniqueItem(store, StringTable.qdu(-1702935917), StringTable.qdu(-1703350255), text2.Trim(), 512);
						}
					}
					store.Write(StringTable.qdu(-1702938290), StringTable.qdu(-1702928030), (object)text);
				}
				else if (AttributeKey.aepe.Equals(key))
				{
					store.Write(StringTable.qdu(-1702938255), StringTable.qdu(-1702938346), (object)text);
				}
				else if (AttributeKey.affi.Equals(key))
				{
					store.Write(StringTable.qdu(-1702938290), StringTable.qdu(-1702926232), (object)text);
				}
				else if (AttributeKey.aepd.Equals(key))
				{
					// Both of these keys go through Encoder2.aebb before writing; keys matching no
					// branch are ignored.
					store.Write(StringTable.qdu(-1702938255), StringTable.qdu(-1702938318), (object)Encoder2.aebb(text));
				}
				else if (AttributeKey.afao.Equals(key))
				{
					store.Write(StringTable.qdu(-1702938255), StringTable.qdu(-1702938431), (object)Encoder2.aebb(text));
				}
				else if (AttributeKey.afmb.Equals(key))
				{
					store.Write(StringTable.qdu(-1702938290), StringTable.qdu(-1702946974), (object)text);
				}
			}
		}
	}

	/// <summary>
	/// Scans items 1 to count and stops at the first whose label equals text3 exactly. With items A
	/// and B, adding B writes nothing, while adding b appends a new item flagged with FlagSet2(i).
	/// </summary>
	private static void AddUniqueItem(IDataStore store, string text, string text2, string text3, int i)
	{
		int num = store.Read(text, text2);
		for (int j = 0; j < num; j++)
		{
			IDocumentElement element = store.Write(text, text2, j + 1);
			if (text3.Equals(element.Label()))
			{
				return;
			}
		}
		store.Write(text, text2, new FlagSet2(i), text3, null);
	}

	/// <summary>
	/// Returns null when the list has no items; otherwise it returns their labels joined by a
	/// separator. The separator is added only after non-empty text, so leading empty labels get
	/// none, and a list of only empty labels yields an empty string, not null.
	/// </summary>
	private static string JoinItems(IDataStore store, string text, string text2)
	{
		int num = store.Read(text, text2);
		StringBuilder stringBuilder = null;
		for (int i = 0; i < num; i++)
		{
			IDocumentElement element = store.Write(text, text2, i + 1);
			if (stringBuilder == null)
			{
				stringBuilder = new StringBuilder();
			}
			else if (stringBuilder.Length > 0)
			{
				stringBuilder.Append(StringTable.qdu(-1702938416));
			}
			stringBuilder.Append(element.Label());
		}
		if (stringBuilder == null)
		{
			return null;
		}
		return stringBuilder.ToString();
	}
}
