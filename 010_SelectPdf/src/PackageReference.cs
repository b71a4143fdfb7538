/// <summary>
/// Wraps a font program source for a PDF font resource, deciding whether it is embedded and which
/// encoding information applies, and later writes the font name and embedded stream into the font
/// dictionary. One constructor starts from a live source and a requested name. The other rebuilds
/// from an existing attribute set, loading data by file for reserved base-font names or through
/// FontLoader otherwise. Flush writes the name once before delegating to the base. WriteTo picks
/// the embedding key and stream from the data's type and the source's connection state.
/// </summary>
internal sealed class PackageReference : ResourceBase<SessionBase2>
{
	internal PackageReference(SessionBase2 source, string name, bool embed)
	{
		SetSource(source);
		Embed = embed;
		ConnectionStatistics statistics = source.GetStorage();
		// Embedding is refused up front when the storage reports it cannot be embedded; the
		// exception carries the storage's name.
		if (embed)
		{
			if (!statistics.CanEmbed())
			{
				throw new CryptoException4(StringTable.GetString(-1702973013)).WithArguments(new object[] { statistics.GetName() });
			}
		}
		// A null or empty name falls back to the fixed string only when the source is enabled;
		// otherwise it passes on unchanged to FontSourceInfo.Create.
		if (name == null || name.Length == 0)
		{
			if (source.IsEnabled())
			{
				name = StringTable.GetString(-1703006659);
			}
		}
		// Both sides are lowercased with the invariant culture, so the match ignores case; a match
		// selects the default source info instead of one created by name.
		if (name != null && StringTable.GetString(-1703006659).ToLowerInvariant().Equals(name.ToLowerInvariant()))
		{
			SourceInfo = FontSourceInfo.CreateDefault();
			return;
		}
		SourceInfo = FontSourceInfo.Create(name);
	}

	internal PackageReference(AttributeSet attributes) : base(attributes)
	{
		WriteName = false;
		Subset = false;
		SourceInfo = SourceInfoReader.Read(attributes.Get(AttributeKey.Encoding), Context);
		AttributeKey baseFont = attributes.GetKey(AttributeKey.BaseFont);
		// The file route is taken only for a reserved-word base name with neither FontDescriptor
		// nor Widths present; an IOException is rewrapped with its cause.
		if (baseFont != null && ReservedWords.IsKeyword(baseFont.GetValue()) && !attributes.Contains(AttributeKey.FontDescriptor) && !attributes.Contains(AttributeKey.Widths))
		{
			try
			{
				FontData = FileReader.Open(baseFont.GetValue(), true);
			}
			catch (System.IO.IOException ex)
			{
				throw new CryptoException4(StringTable.GetString(-1702973260), ex);
			}
		}
		else
		{
			FontData = FontLoader.Load(attributes, SourceInfo, Context);
		}
		// Embed is true only when the loaded data carries a primary stream, so other data types
		// are never embedded from this constructor.
		Embed = FontData is IMatrixSource && ((IMatrixSource)FontData).GetPrimaryValue() != null;
	}

	public override bool ContainsIndex(int index)
	{
		// With an identity mapping the index is looked up directly; otherwise the index must have
		// a code and that code must resolve in the source.
		if (SourceInfo.IsIdentity())
		{
			return FontData.GetItem(index) != null;
		}
		return SourceInfo.HasCode(index) && GetSource().GetItemByCode(SourceInfo.GetCode(index)) != null;
	}

	public override void Flush()
	{
		if (IsFlushed())
		{
			return;
		}
		// Marked before writing, so a re-entrant or repeated Flush returns at once.
		MarkFlushed();
		if (WriteName)
		{
			AttributeKey key;
			string name;
			// Connected sources write the plain storage name under Name; others get a subset name
			// built by FontCache from Subset and Embed, written under BaseName.
			if (GetSource().IsConnected())
			{
				key = AttributeKey.Name;
				name = FontData.GetStorage().GetName();
			}
			else
			{
				key = AttributeKey.BaseName;
				name = FontCache.CreateSubsetName(FontData.GetStorage().GetName(), Subset, Embed);
			}
			SetFontName(name, key);
		}
		base.Flush();
	}

	protected internal void SetIndexes(System.Collections.Generic.ICollection<int> indexes)
	{
		// Callers must pass a SortedSet<int>, since the cast throws for any other collection.
		GetSource().CollectAvailableIds((System.Collections.Generic.SortedSet<int>)indexes, Subset, ExtraIds);
	}

	protected internal override void WriteTo(AttributeSet attributes)
	{
		AttributeNode stream = null;
		if (Embed)
		{
			AttributeKey key;
			if (FontData is IMatrixSource)
			{
				key = ((IMatrixSource)FontData).GetCurrentKey();
				stream = ((IMatrixSource)FontData).GetPrimaryValue();
			}
			else if (GetSource().IsConnected())
			{
				key = AttributeKey.FontFile3;
				try
				{
					byte[] data = GetSource().GetPeerCertificate();
					stream = CreateStream(data, new int[]
					{
						data.Length
					});
					stream.Put(AttributeKey.Subtype, new AttributeKey(StringTable.GetString(-1702973332)));
				}
				catch (CryptoException4 ex)
				{
					LogFactory.GetLogger(typeof(PackageReference)).Warn(ex.Message);
					stream = null;
				}
			}
			else
			{
				key = AttributeKey.FontFile2;
				System.Collections.Generic.SortedSet<int> ids = new System.Collections.Generic.SortedSet<int>();
				// Every used code position contributes an item id: positions with a code resolve
				// by code, others by index, and unresolved positions are skipped.
				for (int i = 0; i < UsedCodes.Length; i++)
				{
					if (UsedCodes[i] != 0)
					{
						int code = SourceInfo.FindCode(i);
						Bit item = code > -1 ? FontData.GetItemByCode(code) : FontData.GetItem(i);
						if (item != null)
						{
							ids.Add(item.GetId());
						}
					}
				}
				GetSource().CollectAvailableIds(ids, Subset, ExtraIds);
				try
				{
					byte[] data;
					// Exported data is used when subsetting or when the maximum fragment length is
					// positive; otherwise the whole program comes from GetPeerCertificate.
					if (Subset || GetSource().GetMaxFragmentLength() > 0)
					{
						data = GetSource().GetExportedData(ids, Subset);
					}
					else
					{
						data = GetSource().GetPeerCertificate();
					}
					stream = CreateStream(data, new int[]
					{
						data.Length
					});
				}
				catch (CryptoException4 ex)
				{
					LogFactory.GetLogger(typeof(PackageReference)).Warn(ex.Message);
					stream = null;
				}
			}
			// A failed export only logs a warning and leaves the stream null, so no key is
			// written; an encoder, if present, runs after the stream is stored.
			if (stream != null)
			{
				attributes.Put(key, stream);
				if (stream.GetEncoder() != null)
				{
					stream.Encode();
				}
			}
		}
	}

	protected internal override bool IsSealed()
	{
		// Only read-only file sources count as sealed.
		return FontData is FileSource && ((FileSource)FontData).IsReadOnly();
	}
}
