	/// <summary>
	/// Serves as the base for parsed font files, exposing family, style flags and units per em.
	/// DetectFontFileKind peeks at the current reader position twice, restoring it each time. A
	/// match with KeyTable.afea means a collection, a fixed-point value of 1.0 means TrueType, and
	/// anything else is Unknown. The table readers do nothing by default.
	/// </summary>
	internal abstract class FontFileBase
	{
		public abstract string GetFamilyName();

		public abstract bool IsBoldStyle();

		public abstract bool IsItalicStyle();

		public abstract short GetUnitsPerEm();

		public abstract short GetStyleIndex();

		internal static FontFileKind DetectFontFileKind(BinaryPacketReader reader)
		{
			FontFileKind result = FontFileKind.Unknown;
			reader.PushPosition();
			uint tag = reader.ReadUInt32();
			reader.PopPosition();
			reader.PushPosition();
			double num = reader.ReadFixed32();
			reader.PopPosition();
			if (tag == KeyTable.afea)
			{
				result = FontFileKind.TrueTypeCollection;
			}
			else if (num == 1.0)
			{
				result = FontFileKind.TrueType;
			}
			return result;
		}

		public virtual void ReadTable(RenderSettings2 tbl)
		{
		}

		public virtual void ReadTableScaled(RenderSettings2 tbl, double version)
		{
		}
	}
