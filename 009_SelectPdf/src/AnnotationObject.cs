/*
 * Wraps a parsed or new PDF dictionary and mirrors several typed objects into it. The setters for
 * action, border, color and appearance store a ValueReference to their object under a resolved
 * key, as do the name-tree and per-thread cache helpers, while resources, signature and metadata
 * live only in fields. The parsing constructor records the document, then either wraps an existing
 * name-tree dictionary or flags it as missing. It then loads the XML metadata stream and resets
 * the dirty state. BuildDefaults adds a one-element array of default entries, and ReleaseResources
 * tears everything down, leaving the instance empty.
 */
using System;
using System.IO;
using System.Xml;

/// <summary>
///	Represents the catalog dictionary of a PDF document.
/// </summary>
public sealed class AnnotationObject : PropertyBag3
{
	//	Attributes

	private AnnotationCollection appearance;

	private EmbeddedFileCollection signature;

	private SettingsPanel action;

	/// <summary>
	/// Null either when the entry was absent at load (see dictionaryMissing) or after
	/// ReleaseResources; EnsureDictionary creates it on demand.
	/// </summary>
	private NameTree dictionary;

	/// <summary>
	/// The metadata loaded from this dictionary.
	/// </summary>
	private PdfaMetadataWriter metadata;

	private ScriptSession color;

	private FormDataManager resources;

	/// <summary>
	/// The document that was used to parse this dictionary.
	/// </summary>
	private PdfDocument3 document;

	/// <summary>
	/// Copy of the entry that was replaced when the action was set.
	/// </summary>
	private PropertyBag3 namesBackup = new PropertyBag3();

	private FolderViewState border;

	/// <summary>
	/// Set when the dictionary entry was not found while loading.
	/// </summary>
	private bool dictionaryMissing = false;

	/// <summary>
	/// Shared object that is created once per thread.
	/// </summary>
	[ThreadStatic]
	internal static StructureTreeBuilder sharedCache;

	//	Constructors

	/// <summary>
	/// Creates a new instance of the class.
	/// </summary>
	internal AnnotationObject()
	{			
		this [StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75568689));
	}

	/// <summary>
	/// Creates a new instance of the class from a parsed dictionary.
	/// </summary>
	/// <param name="a">The document that parsed the dictionary.</param>
	/// <param name="c">the dictionary of this document.</param>
	internal AnnotationObject(PdfDocument3 a, PropertyBag3 c) : base(c)
	{
		// The document must be assigned before LoadMetadata runs, because LoadMetadata hands the
		// loaded extension schema to it.
		document = a;

		// The entry may be an indirect reference, so it is unwrapped first; a value that is not a
		// dictionary is treated as missing.
		PropertyBag3 d = DocumentWriter2.UnwrapIndirect(GetValue(StringResolver.Decode(-75576731))) as PropertyBag3;
 
		if (d != null)
		{
			dictionary = new NameTree(d);
		}
		else
		{
			// Keeps GetDictionary from creating an empty name tree for a dictionary that never had
			// one.
			dictionaryMissing = true;
		}

		LoadMetadata();

		// Runs last so the entries read and created during loading are not reported as changes.
		ResetDirty(this);
	}

	//	Methods

	/// <summary>
	/// Gets the action of this instance.
	/// </summary>
	public SettingsPanel GetAction()
	{
		return action;
	}

	/// <summary>
	/// Sets the action of this instance.
	/// </summary>
	public void SetAction(SettingsPanel value)
	{
		ValueReference e = default(ValueReference);
		
		// Setting the same instance again does nothing, so the entry is not rewritten.
		if (action != value)
		{
			action = value;

			if (this.GetValue(StringResolver.Decode(-75592296)) != null)
			{
				if (GetDocument() != null)
				{
					namesBackup = this.GetValue(StringResolver.Decode(-75592296)) as PropertyBag3;

					e = this.GetValue(StringResolver.Decode(-75592296)) as ValueReference;

					this [StringResolver.Decode(-75592296)] = new ValueReference((ISource)value);

					if (namesBackup != null)
					{
						SetEntry(StringResolver.Decode(-75592296), new PropertyBag3(namesBackup));

						return;
					}

					SetEntry(StringResolver.Decode(-75592296), e);

					return;
				}
			}

			this [StringResolver.Decode(-75592296)] = new ValueReference((ISource)value);
		}
	}

	/// <summary>
	/// Gets the border state.
	/// </summary>
	internal FolderViewState GetBorder()
	{
		return border;
	}

	/// <summary>
	/// Sets the border state.
	/// </summary>
	internal void SetBorder(FolderViewState value)
	{
		border = value;
		
		// Unlike the other setters, this writes the entry even when the same state is set again.
		this [StringResolver.Decode(-75569658)] = new ValueReference((ISource)border);
	}

	/// <summary>
	/// Gets the shared object in effect.
	/// </summary>
	public static StructureTreeBuilder GetSharedCache()
	{
		return sharedCache;
	}

	/// <summary>
	/// Gets the color session.
	/// </summary>
	public ScriptSession GetColor()
	{
		return color;
	}

	/// <summary>
	/// Sets the color session.
	/// </summary>
	public void SetColor(ScriptSession value)
	{
		if (color != value)
		{
			color = value;
			
			this [StringResolver.Decode(-75619215)] = new ValueReference((ISource)color);
		}
	}

	/// <summary>
	/// Gets the name tree of this dictionary.
	/// </summary>
	public NameTree GetDictionary()
	{
		if (!dictionaryMissing)
		{
			// A name tree is only created here when one existed at load; after ReleaseResources
			// this builds a fresh, empty one.
			EnsureDictionary();
		}

		return dictionary;
	}

	/// <summary>
	/// Returns the parent dictionary, if any.
	/// </summary>
	internal PropertyBag3 GetParentObject()
	{
		PropertyBag3 a = null;

		// Returns null when the key is absent or when its value does not resolve to a dictionary.
		if (ContainsKey2(StringResolver.Decode(-75564449)))
		{
			PropertyBag3 c = DocumentWriter2.UnwrapIndirect(GetValue(StringResolver.Decode(-75564449))) as PropertyBag3;
			
			a = c;
		}

		return a;
	}

	/// <summary>
	/// Gets the resources of this dictionary.
	/// </summary>
	internal FormDataManager GetResources()
	{
		return resources;
	}

	/// <summary>
	/// Sets the resources of this dictionary.
	/// </summary>
	internal void SetResources(FormDataManager value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75592288));
		}
		
		// Only the field changes; unlike SetAppearance, no dictionary entry is written.
		resources = value;
	}

	/// <summary>
	/// Gets the document in effect for this dictionary.
	/// </summary>
	internal PdfDocument3 GetDocument()
	{
		return document;
	}

	/// <summary>
	/// Gets the appearance collection.
	/// </summary>
	internal AnnotationCollection GetAppearance()
	{
		return appearance;
	}

	/// <summary>
	/// Sets the appearance collection.
	/// </summary>
	internal void SetAppearance(AnnotationCollection value)
	{
		if (appearance != value)
		{
			appearance = value;
			
			this [StringResolver.Decode(-75619008)] = new ValueReference((ISource)value);
		}
	}

	/// <summary>
	/// Gets the embedded file collection.
	/// </summary>
	internal EmbeddedFileCollection GetSignature()
	{
		return signature;
	}

	/// <summary>
	/// Sets the embedded file collection.
	/// </summary>
	internal void SetSignature(EmbeddedFileCollection value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75592288));
		}
		
		signature = value;
	}

	/// <summary>
	/// Gets the metadata of this dictionary.
	/// </summary>
	internal PdfaMetadataWriter GetMetadata()
	{
		return metadata;
	}

	/// <summary>
	/// Sets the metadata of this dictionary.
	/// </summary>
	internal void SetMetadata(PdfaMetadataWriter value)
	{
		// A null metadata is accepted only when the document's forcesPdfA flag is set.
		if (value == null && !document.forcesPdfA)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75624401));
		}
		
		metadata = value;
	}

	internal void EnsureDictionary()
	{
		// Created once; the new tree is stored by reference, so later changes to it reach the
		// dictionary.
		if (dictionary == null)
		{
			dictionary = new NameTree();

			ValueReference a = new ValueReference((ISource)dictionary);
			
			this [StringResolver.Decode(-75576731)] = a;
		}
	}
	
	/// <summary>
	/// Creates the shared object when this dictionary has none.
	/// </summary>
	internal void EnsureSharedCache()
	{
		// The cache is per thread, so a second instance on a thread that already holds one gets no
		// entry written.
		if (!ContainsKey2(StringResolver.Decode(-75572348)) && sharedCache == null)
		{
			sharedCache = new StructureTreeBuilder();

			this[StringResolver.Decode(-75572348)] = new ValueReference((PdfObject2)sharedCache);
		}
	}

	/// <summary>
	/// Loads the metadata stream of this dictionary.  This should only be used on 
	/// startup of the document.  
	/// </summary>
	private void LoadMetadata()
	{
		PdfStream2 a = DocumentWriter2.UnwrapIndirect(this.GetValue(StringResolver.Decode(-75624401))) as PdfStream2;

		if (a != null)
		{
			bool e = false;

			// Checks the stream's filter entry, which may be a single name or an array of names,
			// for one specific filter name.
			if (a.ContainsKey2(StringResolver.Decode(-75501114)))
			{
				PdfObject2 c = a.GetValue(StringResolver.Decode(-75501114));

				if (c is ValueReference)
				{
					c = ((ValueReference)c).GetValue();
				}

				if (c != null)
				{
					if (c is PdfName)
					{
						if (((PdfName)c).GetName() == StringResolver.Decode(-75501101))
						{
							e = true;
						}
					}
					else if (c is ObjectArray2)
					{
						foreach (object o in (ObjectArray2)c)
						{
							if ((((PdfObject2)o) as PdfName).GetName() == StringResolver.Decode(-75501101))
							{
								e = true;
							}
						}
					}
				}
			}

			// New streams, or streams using that filter, have their filter chain applied before
			// their bytes are read.
			if (a.IsNew() | e)
			{
				a.ApplyFilterChain();
			}

			MemoryStream b = new MemoryStream(a.GetBytes());

			XmlDocument d = new XmlDocument();
			// With no resolver, references to external resources inside the XML are not fetched
			// while loading.
			d.XmlResolver = null;

			try
			{
				d.Load(b);
			}
			catch (XmlException)
			{
				// A first parse failure is retried once after applying the filter chain; a second
				// failure returns with metadata left null.
				a.ApplyFilterChain();

				b = new MemoryStream(a.GetBytes());

				try
				{
					d.Load(b);
				}
				catch (XmlException)
				{
					return;
				}
			}

			metadata = new PdfaMetadataWriter(d);

			// Relies on the document field, which the constructor sets before calling
			// LoadMetadata.
			GetDocument().SetExtensionSchema(metadata.GetExtensionWriter());
			
			metadata.useLegacyFlag = true;
		}
	}

	/// <summary>
	/// Builds one dictionary of six fixed entries, one of them an empty text. It stores that
	/// dictionary as the only element of a new array, replacing any array already under that key.
	/// </summary>
	internal void BuildDefaults()
	{
		PropertyBag3 a = new PropertyBag3();

		a[StringResolver.Decode(-75685778)] = new PdfName(StringResolver.Decode(-75568915));
		a[StringResolver.Decode(-75567589)] = new TextValue(StringResolver.Decode(-75592271));
		a[StringResolver.Decode(-75619286)] = new TextValue(string.Empty);
		a[StringResolver.Decode(-75567141)] = new TextValue(StringResolver.Decode(-75592380));
		a[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75567564));
		a[StringResolver.Decode(-75567123)] = new TextValue(StringResolver.Decode(-75592351));

		ObjectArray2 entries = new ObjectArray2();
		entries.Insert(0, a);
		this[StringResolver.Decode(-75567208)] = entries;
	}

	/// <summary>
	/// Tears down in a fixed order. The name tree and embedded files are released or cleared before
	/// their fields are nulled. The thread's shared cache is cleared for every instance on this
	/// thread, and finally Clear5 removes the dictionary's own entries.
	/// </summary>
	internal void ReleaseResources()
	{
		if (dictionary != null)
		{
			dictionary.Release();
			
			dictionary = null;
		}

		if (action != null)
		{
			action = null;
		}

		if (signature != null)
		{
			signature.ClearEntries();
			
			signature = null;
		}

		if (sharedCache != null)
		{
			sharedCache.Clear5();
			sharedCache = null;
		}

		color = null;

		document = null;
		
		resources = null;
		
		metadata = null;
		
		appearance = null;

		this.Clear5();
	}
}
