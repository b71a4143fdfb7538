/*
 * Builds one property bag of named entries for a canvas, taken from the canvas's dictionary node
 * and from every node reached by following its link entries upward. BuildPageData drives the work:
 * it runs the Collect methods on the starting node and then on each ancestor. MergeEntries appends
 * each partial dictionary in turn, so entries from the starting node are added first.
 * CollectFontResources also fills a metrics dictionary passed by ref across all levels, which is
 * finally stored in fontResources. The isRendering flag is copied from the canvas at the start of
 * BuildPageData and read later by CollectFontResources.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

internal sealed class PageMetadataReader
{
	/// <summary>
	/// Shared instance returned by GetInstance; BuildPageData stores per-call state (isRendering,
	/// fontResources) on it.
	/// </summary>
	private static PageMetadataReader instance;

	/// <summary>
	/// Copied from the canvas at the start of each BuildPageData call. A direct call to
	/// CollectFontResources sees the value left by the last BuildPageData.
	/// </summary>
	private bool isRendering;

	/// <summary>
	/// Metrics gathered by the last BuildPageData, keyed by name. The dictionary is replaced as a
	/// whole, not merged.
	/// </summary>
	internal Dictionary<string, FontMetricsReader> fontResources;

	private static object syncRoot = new object();

	/// <summary>
	/// Creates the instance under syncRoot when none exists yet, then returns it. Later calls
	/// return the same object without taking the lock.
	/// </summary>
	public static PageMetadataReader GetInstance()
	{
		if (instance == null)
		{
			object lockObject = syncRoot;
			bool lockTaken = false;
			try
			{
				System.Threading.Monitor.Enter(lockObject, ref lockTaken);
				instance = new PageMetadataReader();
			}
			finally
			{
				if (lockTaken)
				{
					System.Threading.Monitor.Exit(lockObject);
				}
			}
		}
		return instance;
	}

	/// <summary>
	/// Only the starting node gets all six Collect passes and the child list. Each ancestor reached
	/// in the loop only gets the resolved-entry and font-resource passes.
	/// </summary>
	public PropertyBag BuildPageData(DocumentCanvas a)
	{
		PropertyBag result = new PropertyBag();
		this.isRendering = a.IsRendering;
		PropertyBag3 node = a.__nb507e7ba8e4e38eddee13c9a();
		ObjectArray2 childList = a.GetChildList();
		float lastReference = 0f;
		PropertyBag3 previous = null;
		// Shared by reference across every CollectFontResources call below. A name whose metrics
		// were built at one level is skipped at every later level.
		Dictionary<string, FontMetricsReader> fonts = new Dictionary<string, FontMetricsReader>();
		result = this.MergeEntries(result, this.CollectResolvedEntries(node, a));
		result = this.MergeEntries(result, this.CollectFontResources(node, a, ref fonts));
		result = this.MergeEntries(result, this.CollectDirectEntries(node));
		result = this.MergeEntries(result, this.CollectArrayEntries(node));
		result = this.MergeEntries(result, this.CollectMixedEntries(node));
		result = this.MergeEntries(result, this.CollectLinkedEntries(node));
		if (childList != null)
		{
			result.Add(StringResolver.Decode(-75567098), childList);
		}
		// Walks upward: the container entry of the current node is resolved, and its link entry
		// becomes the next node. Then each dictionary inside the container that has its own link
		// entry may redirect the walk again.
		while (node != null && node.ContainsKey2(StringResolver.Decode(-75517593)))
		{
			previous = node;
			// The container entry may be stored directly or as a reference; both forms are
			// resolved to a dictionary here.
			PropertyBag3 container = (node.GetValue(StringResolver.Decode(-75517593)) is ValueReference ? (node.GetValue(StringResolver.Decode(-75517593)) as ValueReference).GetValue() as PropertyBag3 : node.GetValue(StringResolver.Decode(-75517593)) as PropertyBag3);
			node = container.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3;
			foreach (KeyValuePair<PdfName, PdfObject2> keyValuePair in container.GetEntries())
			{
				PropertyBag3 entry = (keyValuePair.Value is ValueReference ? (keyValuePair.Value as ValueReference).GetValue() as PropertyBag3 : keyValuePair.Value as PropertyBag3);
				if (entry == null || !entry.ContainsKey2(StringResolver.Decode(-75517609)))
				{
					continue;
				}
				if (entry.GetValue(StringResolver.Decode(-75517609)) is ValueReference)
				{
					ValueReference reference = entry.GetValue(StringResolver.Decode(-75517609)) as ValueReference;
					// A reference is skipped when its ith matches the last one followed.
					// lastReference starts at 0, so the first comparison is against 0.
					if (lastReference == reference.GetKey().ith)
					{
						continue;
					}
					node = reference.GetValue() as PropertyBag3;
					lastReference = reference.GetKey().ith;
				}
				else
				{
					node = entry.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3;
				}
				// Reaching the node just left stops the walk. With node set to null, the two
				// Collect calls below return empty dictionaries and the while condition fails.
				if (node != null && node.Equals(previous))
				{
					node = null;
					previous = null;
				}
				result = this.MergeEntries(result, this.CollectResolvedEntries(node, a));
				result = this.MergeEntries(result, this.CollectFontResources(node, a, ref fonts));
			}
		}
		this.fontResources = fonts;
		// Only the three quarter-turn rotations add an angle entry; any other rotation leaves the
		// key absent.
		if (a.GetRotation() == RotationAngle.RotateAngle90)
		{
			result.Add(StringResolver.Decode(-75609468), 90f);
		}
		else if (a.GetRotation() == RotationAngle.RotateAngle180)
		{
			result.Add(StringResolver.Decode(-75609468), 180f);
		}
		else if (a.GetRotation() == RotationAngle.RotateAngle270)
		{
			result.Add(StringResolver.Decode(-75609468), 270f);
		}
		return result;
	}

	/// <summary>
	/// Turns every entry of the dictionary under this key into a GraphicsRenderer named by its key.
	/// Referenced entries are resolved first. An entry that is neither a dictionary nor a reference
	/// to one is passed to the renderer as null.
	/// </summary>
	internal Dictionary<string, object> CollectDirectEntries(PropertyBag3 a)
	{
		Dictionary<string, object> entries = new Dictionary<string, object>();
		if (a != null && a.ContainsKey2(StringResolver.Decode(-75622588)))
		{
			PdfObject2 value = (a.GetValue(StringResolver.Decode(-75622588)) is PropertyBag3 ? a.GetValue(StringResolver.Decode(-75622588)) : (a.GetValue(StringResolver.Decode(-75622588)) as ValueReference).GetValue());
			if (value is PropertyBag3)
			{
				foreach (KeyValuePair<PdfName, PdfObject2> keyValuePair in ((PropertyBag3)value).GetEntries())
				{
					PropertyBag3 item = (keyValuePair.Value is ValueReference ? (keyValuePair.Value as ValueReference).GetValue() as PropertyBag3 : keyValuePair.Value as PropertyBag3);
					entries.Add(keyValuePair.Key.GetName(), new GraphicsRenderer(item, keyValuePair.Key.GetName()));
				}
			}
		}
		return entries;
	}

	/// <summary>
	/// Keeps three kinds of entries, each wrapped in ObjectWrapper2. A reference is resolved as an
	/// array, a name is stored as is, and a direct array is stored as is. Entries of any other kind
	/// are left out.
	/// </summary>
	internal Dictionary<string, object> CollectArrayEntries(PropertyBag3 a)
	{
		PdfObject2 value;
		Dictionary<string, object> entries = new Dictionary<string, object>();
		if (a != null && a.ContainsKey2(StringResolver.Decode(-75522340)))
		{
			if (a.GetValue(StringResolver.Decode(-75522340)) is PropertyBag3)
			{
				value = (a.GetValue(StringResolver.Decode(-75522340)) as PropertyBag3);
			}
			else
			{
				value = (a.GetValue(StringResolver.Decode(-75522340)) as ValueReference).GetValue();
			}
			if (value is PropertyBag3)
			{
				foreach (KeyValuePair<PdfName, PdfObject2> keyValuePair in ((PropertyBag3)value).GetEntries())
				{
					if (keyValuePair.Value is ValueReference)
					{
						ObjectArray2 referencedArray = (keyValuePair.Value as ValueReference).GetValue() as ObjectArray2;
						entries.Add(keyValuePair.Key.GetName(), new ObjectWrapper2(referencedArray));
					}
					if (keyValuePair.Value is PdfName)
					{
						PdfName name = keyValuePair.Value as PdfName;
						entries.Add(keyValuePair.Key.GetName(), new ObjectWrapper2(name));
					}
					ObjectArray2 array = keyValuePair.Value as ObjectArray2;
					if (array == null)
					{
						continue;
					}
					entries.Add(keyValuePair.Key.GetName(), new ObjectWrapper2(array));
				}
			}
		}
		return entries;
	}

	/// <summary>
	/// Only a directly stored dictionary under this key is read. Within it, only referenced values
	/// are kept, each wrapped after being resolved.
	/// </summary>
	internal Dictionary<string, object> CollectLinkedEntries(PropertyBag3 a)
	{
		Dictionary<string, object> entries = new Dictionary<string, object>();
		if (a != null && a.ContainsKey2(StringResolver.Decode(-75622490)))
		{
			PropertyBag3 value = a.GetValue(StringResolver.Decode(-75622490)) as PropertyBag3;
			if (value != null)
			{
				foreach (KeyValuePair<PdfName, PdfObject2> keyValuePair in value.GetEntries())
				{
					ValueReference reference = keyValuePair.Value as ValueReference;
					if (reference == null)
					{
						continue;
					}
					entries.Add(keyValuePair.Key.GetName(), new ObjectWrapper2(reference.GetValue()));
				}
			}
		}
		return entries;
	}

	/// <summary>
	/// Only referenced values are kept. The target is wrapped as an array when it resolves to one
	/// and as a dictionary when it resolves to one. Reusing value inside the loop does not disturb
	/// the iteration, because GetEntries was evaluated once before the loop.
	/// </summary>
	internal Dictionary<string, object> CollectMixedEntries(PropertyBag3 a)
	{
		PdfObject2 value;
		Dictionary<string, object> entries = new Dictionary<string, object>();
		if (a != null && a.ContainsKey2(StringResolver.Decode(-75622437)))
		{
			if (a.GetValue(StringResolver.Decode(-75622437)) is PropertyBag3)
			{
				value = (a.GetValue(StringResolver.Decode(-75622437)) as PropertyBag3);
			}
			else
			{
				value = (a.GetValue(StringResolver.Decode(-75622437)) as ValueReference).GetValue();
			}
			if (value is PropertyBag3)
			{
				foreach (KeyValuePair<PdfName, PdfObject2> keyValuePair in ((PropertyBag3)value).GetEntries())
				{
					if (!(keyValuePair.Value is ValueReference))
					{
						continue;
					}
					value = (keyValuePair.Value as ValueReference).GetValue() as ObjectArray2;
					if (value != null)
					{
						entries.Add(keyValuePair.Key.GetName(), new ObjectWrapper2(value as ObjectArray2));
					}
					value = (keyValuePair.Value as ValueReference).GetValue() as PropertyBag3;
					if (value == null)
					{
						continue;
					}
					entries.Add(keyValuePair.Key.GetName(), new ObjectWrapper2(value as PropertyBag3));
				}
			}
		}
		return entries;
	}

	/// <summary>
	/// Builds one EmbeddedFont2 per entry of the dictionary under this key, resolving it first when
	/// needed. For a reference that has a key, the key's text is passed along as a second argument.
	/// </summary>
	internal Dictionary<string, object> CollectWrappedEntries(PropertyBag3 a)
	{
		Dictionary<string, object> entries = new Dictionary<string, object>();
		if (a != null)
		{
			PdfObject2 item = a.GetValue(StringResolver.Decode(-75596960));
			if (item != null)
			{
				PropertyBag3 fonts = (item is ValueReference ? (item as ValueReference).GetValue() as PropertyBag3 : item as PropertyBag3);
				if (fonts != null)
				{
					foreach (KeyValuePair<PdfName, PdfObject2> keyValuePair in fonts.GetEntries())
					{
						if (keyValuePair.Value is ValueReference)
						{
							if ((keyValuePair.Value as ValueReference).GetKey() != null)
							{
								entries.Add(keyValuePair.Key.GetName(), new EmbeddedFont2((keyValuePair.Value as ValueReference).GetValue(), (keyValuePair.Value as ValueReference).GetKey().ToString()));
							}
							else
							{
								entries.Add(keyValuePair.Key.GetName(), new EmbeddedFont2((keyValuePair.Value as ValueReference).GetValue()));
							}
						}
						else if (!(keyValuePair.Value is PropertyBag3))
						{
							entries.Add(keyValuePair.Key.GetName(), new EmbeddedFont2(keyValuePair.Value));
						}
						else
						{
							entries.Add(keyValuePair.Key.GetName(), new EmbeddedFont2(keyValuePair.Value));
						}
					}
				}
			}
		}
		return entries;
	}

	/// <summary>
	/// Rebuilds the whole page data on every call, then parses e with the entry stored under c. The
	/// AllSameKind result of the bag is passed as the second argument.
	/// </summary>
	public string DecodeStringValue(DocumentCanvas a, string c, string e)
	{
		PropertyBag pageData = this.BuildPageData(a);
		Encoding.Default.GetBytes(e);
		return (pageData[c] as EmbeddedFont2).ParseTextOperand(e, pageData.AllSameKind());
	}

	/// <summary>
	/// Page-level entries are added first. The entries of the document node's shared dictionary,
	/// read through an ImageResourceCache, are then added to the same dictionary unless the name is
	/// already present.
	/// </summary>
	internal Dictionary<string, object> CollectResolvedEntries(PropertyBag3 a, DocumentCanvas c)
	{
		Dictionary<string, object> entries = new Dictionary<string, object>();
		if (a != null)
		{
			PdfObject2 item = a.GetValue(StringResolver.Decode(-75596960));
			if (item != null)
			{
				// The dictionary under this key may be direct or referenced; anything else yields
				// no entries from the page level.
				PropertyBag3 fonts = (item is ValueReference ? (item as ValueReference).GetValue() as PropertyBag3 : item as PropertyBag3);
				if (fonts != null)
				{
					foreach (KeyValuePair<PdfName, PdfObject2> keyValuePair in fonts.GetEntries())
					{
						if (keyValuePair.Value is ValueReference)
						{
							if ((keyValuePair.Value as ValueReference).GetKey() != null)
							{
								entries.Add(keyValuePair.Key.GetName(), new EmbeddedFont2((keyValuePair.Value as ValueReference).GetValue(), (keyValuePair.Value as ValueReference).GetKey().ToString()));
							}
							else
							{
								entries.Add(keyValuePair.Key.GetName(), new EmbeddedFont2((keyValuePair.Value as ValueReference).GetValue()));
							}
						}
						else if (!(keyValuePair.Value is PropertyBag3))
						{
							entries.Add(keyValuePair.Key.GetName(), new EmbeddedFont2(keyValuePair.Value));
						}
						else
						{
							entries.Add(keyValuePair.Key.GetName(), new EmbeddedFont2(keyValuePair.Value));
						}
					}
				}
			}
			// Checked once per node, so every level of the upward walk repeats this document-level
			// lookup.
			PdfObject2 shared = c.GetDocumentNode().GetValue(StringResolver.Decode(-75609455));
			if (shared != null)
			{
				ImageResourceCache cache = new ImageResourceCache((shared as ValueReference).GetValue() as PropertyBag3);
				PdfObject2 item1 = cache.GetValue(StringResolver.Decode(-75596960));
				if (item1 != null)
				{
					PropertyBag3 sharedFonts = item1 as PropertyBag3;
					if (sharedFonts != null)
					{
						foreach (KeyValuePair<PdfName, PdfObject2> keyValuePair1 in sharedFonts.GetEntries())
						{
							if (entries.ContainsKey(keyValuePair1.Key.GetName()))
							{
								continue;
							}
							if (keyValuePair1.Value is PropertyBag3)
							{
								entries.Add(keyValuePair1.Key.GetName(), new EmbeddedFont2(keyValuePair1.Value));
								continue;
							}
							entries.Add(keyValuePair1.Key.GetName(), new EmbeddedFont2(keyValuePair1.Value, (keyValuePair1.Value as ValueReference).GetKey().ToString()));
						}
					}
				}
			}
		}
		return entries;
	}

	/// <summary>
	/// Classifies each container entry. A direct dictionary becomes a GraphicsRenderer. A
	/// referenced dictionary is branched on the name under its type key. One name gives a
	/// FaxImageDecoder, another lets nested names get metrics built, and the rest fall through to a
	/// GraphicsRenderer. A referenced entry without that key is skipped entirely.
	/// </summary>
	internal Dictionary<string, object> CollectFontResources(PropertyBag3 a, DocumentCanvas c, ref Dictionary<string, FontMetricsReader> e)
	{
		Dictionary<string, object> entries = new Dictionary<string, object>();
		if (a != null && a.ContainsKey2(StringResolver.Decode(-75517593)))
		{
			PdfObject2 container;
			if (a.GetValue(StringResolver.Decode(-75517593)) is PropertyBag3)
			{
				container = a.GetValue(StringResolver.Decode(-75517593));
			}
			else
			{
				container = (a.GetValue(StringResolver.Decode(-75517593)) as ValueReference).GetValue();
			}
			if (container is PropertyBag3)
			{
				foreach (KeyValuePair<PdfName, PdfObject2> keyValuePair in ((PropertyBag3)container).GetEntries())
				{
					PropertyBag3 item;
					if (!(keyValuePair.Value is ValueReference))
					{
						item = keyValuePair.Value as PropertyBag3;
						if (item != null)
						{
							entries.Add(keyValuePair.Key.GetName(), new GraphicsRenderer(item, keyValuePair.Key.GetName()));
						}
						continue;
					}
					item = (keyValuePair.Value as ValueReference).GetValue() as PropertyBag3;
					if (!item.ContainsKey2(StringResolver.Decode(-75527467)))
					{
						continue;
					}
					if ((item.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75517583))
					{
						// The decoder uses metrics already gathered in e under the same name when
						// present, otherwise a fresh FontMetricsReader. Metrics built earlier in
						// the walk therefore reach decoders created later.
						FaxImageDecoder decoder = new FaxImageDecoder((PdfObject2)item, new FontMetricsReader());
						if (e.ContainsKey(keyValuePair.Key.GetName()))
						{
							decoder = new FaxImageDecoder((PdfObject2)item, e[keyValuePair.Key.GetName()]);
						}
						entries.Add(keyValuePair.Key.GetName(), decoder);
					}
					else if ((item.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75759573) && c != null)
					{
						// Looks inside the item's linked dictionary for a nested container
						// dictionary. The nested dictionary's key names decide which metrics to
						// build.
						if (item.ContainsKey2(StringResolver.Decode(-75517609)) && item.GetValue(StringResolver.Decode(-75517609)) is PropertyBag3)
						{
							foreach (KeyValuePair<PdfName, PdfObject2> keyValuePair1 in (item.GetValue(StringResolver.Decode(-75517609)) as PropertyBag3).GetEntries())
							{
								if (keyValuePair1.Key.GetName() != StringResolver.Decode(-75517593) || !(keyValuePair1.Value is PropertyBag3))
								{
									continue;
								}
								Dictionary<PdfName, PdfObject2> innerEntries = (keyValuePair1.Value as PropertyBag3).GetEntries();
								// Outside rendering the nested names are ignored, and only the
								// GraphicsRenderer below is added.
								if (!this.isRendering)
								{
									continue;
								}
								foreach (KeyValuePair<PdfName, PdfObject2> keyValuePair2 in innerEntries)
								{
									if (e.ContainsKey(keyValuePair2.Key.GetName()))
									{
										continue;
									}
									// Each new name decodes the item's stream again and rewinds it
									// to 0, so the reader always starts from the first decoded
									// byte.
									PdfStream2 fontStream = item as PdfStream2;
									fontStream.ApplyFilterChain();
									Stream stream = fontStream.GetStream();
									stream.Position = (long)0;
									SeekableStreamReader reader = new SeekableStreamReader(stream);
									reader.SetPosition((long)0);
									FontMetricsReader metrics = new FontMetricsReader(reader, keyValuePair2.Key.GetName(), c.__n2233a72ebfd72adeb1235ea9());
									e.Add(keyValuePair2.Key.GetName(), metrics);
								}
							}
						}
						entries.Add(keyValuePair.Key.GetName(), new GraphicsRenderer(item, keyValuePair.Key.GetName()));
					}
					// Keeps the GraphicsRenderer added in the branch above from being added twice.
					// FaxImageDecoder entries are also left in place here.
					if (entries.ContainsKey(keyValuePair.Key.GetName()))
					{
						continue;
					}
					entries.Add(keyValuePair.Key.GetName(), new GraphicsRenderer(item, keyValuePair.Key.GetName()));
				}
			}
		}
		return entries;
	}

	/// <summary>
	/// Appends into a and returns the same instance. Key clashes are handled by PropertyBag.Add.
	/// </summary>
	internal PropertyBag MergeEntries(PropertyBag a, Dictionary<string, object> c)
	{
		foreach (KeyValuePair<string, object> keyValuePair in c)
		{
			a.Add(keyValuePair.Key, keyValuePair.Value);
		}
		return a;
	}
}
