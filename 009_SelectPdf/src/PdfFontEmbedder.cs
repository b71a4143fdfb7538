internal sealed partial class PdfFontEmbedder : FontProgram2
    {
        /// <summary>
        /// Set only by the stream constructors and the copy constructor. OpenFontReader rewinds and
        /// reads it again when font is null, and StreamsEqual compares it, so the reference is kept
        /// until the closing method drops it.
        /// </summary>
        private System.IO.Stream fontStream;
        /// <summary>
        /// When this is set, OpenFontReader reads from it before fontStream or fontPath. On .NET
        /// Core, LoadFontSource can replace it with a substitute of the same size and style.
        /// </summary>
        private System.Drawing.Font font;
        private string fontPath;
        private float size;
		private FontProperties2 fontDescriptor;
		private PropertyBag3 type0Dictionary;
		private PropertyBag3 cidFontDictionary;
		private PropertyBag3 descriptorDictionary;
		private PdfStream2 fontDataStream;
		private PdfStream2 unicodeMapStream;
		private PdfStream2 cidSetStream;
		/// <summary>
		/// Created by LoadFontSource or LoadFromStream, or taken from the source instance by the
		/// copy constructor. All glyph lookups, subsetting and metrics go through it. The closing
		/// method releases it and sets it to null, so no other member that uses it can run
		/// afterwards.
		/// </summary>
		private FontSubsetter2 fontSource;
		/// <summary>
		/// Maps glyph ids to Glyph entries. Once it is non-null, WriteFontData, WriteUnicodeMap and
		/// BuildWidthsArray take their glyph-based paths instead of the usedChars paths, even when
		/// usedChars also holds chars.
		/// </summary>
		private System.Collections.Generic.Dictionary<int, Glyph> glyphChars;
		/// <summary>
		/// Glyph cells used to build the widths array. SetGlyphMappings can supply them, but the
		/// default BuildWidthsArray path replaces the list with cells looked up from usedChars.
		/// </summary>
		private System.Collections.Generic.List<GlyphCell> glyphIndexes;
		/// <summary>
		/// Read only by BuildWidthsArray when noSubsetTag is set: false takes every glyph of the
		/// font from fontSource, true takes only the glyphs of usedChars.
		/// </summary>
		internal bool isCidOrdered;
		/// <summary>
		/// Used as a concurrent set: every value is '\0' and only the keys matter, so adding the
		/// same char twice leaves one entry.
		/// </summary>
		private System.Collections.Concurrent.ConcurrentDictionary<char, char> usedChars;
		private string fontName;
		/// <summary>
		/// Render state read from fontSource. It is refreshed whenever fontSource is recreated, and
		/// its DisplayText and FlagBits are what the equality overload compares.
		/// </summary>
		internal LayoutState metrics;
		private FontEmbedMode embedMode;
		/// <summary>
		/// When true, CreateFontName leaves out the generated prefix and the '+', AddGlyphCodes
		/// skips its widths rebuild, and BuildWidthsArray uses its per-glyph branch.
		/// </summary>
		private bool noSubsetTag;
		/// <summary>
		/// Empty unless passed to the stream constructor. LoadFromStream uses the FontSubsetter2
		/// constructor that takes a type only when this is non-empty.
		/// </summary>
		private string fontType = string.Empty;
		private bool isNetCore;
		/// <summary>
		/// Set by LoadFontSource when it reloaded the font from a file found in the registry.
		/// BuildFontObjects then opens that file again and clears the flag.
		/// </summary>
		private bool useFileReader;
		/// <summary>
		/// Copied from the writer's isFlushing in OnFontDataWriting just before WriteFontData runs.
		/// In the subset branch, a true value adds a second subsetting pass.
		/// </summary>
		private bool containsSubstitutionChars;
		/// <summary>
		/// When true, BuildType0Dictionary writes the array inline and registers no write handler,
		/// the descriptor gets no font file reference, and CreateFontName drops the subset prefix.
		/// </summary>
		private bool embeddable;

        #region ==================================== CONSTRUCTORS =========================================

        /// <summary>
        /// Initializes a new instance of the <see cref="PdfFontEmbedder"/> class for a given font.
        /// </summary>
        /// <param name="font">The font for which to create the instance.</param>
        /// <param name="size">The size of the font.</param>
        /// <param name="embedMode">The embedding mode.</param>
        /// <param name="isNetCore">The flag that the target environment is netcore</param>
        internal PdfFontEmbedder(
			System.Drawing.Font font,
			float size,
			FontEmbedMode embedMode,
			bool isNetCore)
        {
            // Only null is rejected. LoadFontSource reads this.font, so it must be assigned before
            // that call.
            if (font == null)
                throw new System.ArgumentNullException(StringResolver.Decode(-75599882));

            this.font = font;
            this.size = size;
            this.embedMode = embedMode;
			this.isNetCore = isNetCore;

			// With isNetCore true, a font whose file cannot be found in the registry is replaced
			// by a substitute before fontSource is built.
			LoadFontSource();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PdfFontEmbedder"/> class for font by a
        /// given font path.
        /// </summary>
        /// <param name="fontPath">The font path.</param>
        /// <param name="size">The size.</param>
        /// <param name="embedMode">The embedding mode.</param>
		public PdfFontEmbedder(
			string fontPath,
			float size,
			FontEmbedMode embedMode)
		{
            if (fontPath == null)
                throw new System.ArgumentNullException(StringResolver.Decode(-75599987));

            // An empty path is rejected here. A path that exists in form but cannot be opened
            // fails later in OpenFontReader, with an exception message that includes the path.
            if (fontPath.Length == 0)
                throw new System.ArgumentException(StringResolver.Decode(-75599976));

            this.fontPath = fontPath;
            this.size = size;
            this.embedMode = embedMode;

			// font and fontStream are both null here, so OpenFontReader opens fontPath directly as
			// a file.
			LoadFontSource();
		}

        /// <summary>
        /// Initializes a new instance of the <see cref="PdfFontEmbedder"/> class for font by a
        /// given stream and font type.
        /// </summary>
        /// <param name="stream">The stream.</param>
        /// <param name="size">The size.</param>
        /// <param name="embedMode">The embedding mode.</param>
        /// <param name="fontType">Type of the font.</param>
        internal PdfFontEmbedder(
			System.IO.Stream stream,
			float size,
			FontEmbedMode embedMode,
			string fontType)
		{
			this.fontType = fontType;

			if (stream == null)
				throw new System.ArgumentNullException(StringResolver.Decode(-75599951));

			fontStream = stream;
			this.size = size;
			this.embedMode = embedMode;
            // The whole stream is copied into memory using its Length, with a single Read from its
            // current position. The stream must therefore support Length, and a partial read
            // leaves the tail of the array as zeros.
            byte[] p = new byte[stream.Length];
            fontStream.Read(p, 0, p.Length);
            // Loading from a private copy keeps the caller's stream untouched in fontStream, so
            // OpenFontReader can later rewind and read it again to embed the full font.
            System.IO.MemoryStream s = new System.IO.MemoryStream(p);

			try
			{
                LoadFromStream(s);
			}
			finally
			{
				s.Dispose();
			}
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PdfFontEmbedder"/> class for font by a
		/// given stream.
		/// </summary>
		/// <param name="stream">The stream.</param>
		/// <param name="size">The size.</param>
		/// <param name="embedMode">The embedding mode.</param>
        public PdfFontEmbedder(
			System.IO.Stream stream,
			float size,
			FontEmbedMode embedMode)
		{
			if (stream == null)
				throw new System.ArgumentNullException(StringResolver.Decode(-75600052));

			fontStream = stream;
			this.size = size;
			this.embedMode = embedMode;
			// Same copy as in the typed stream constructor. fontType stays empty, so
			// LoadFromStream picks the FontSubsetter2 constructor that takes no type.
			byte[] i = new byte[stream.Length];
            fontStream.Read(i, 0, i.Length);
            System.IO.MemoryStream p = new System.IO.MemoryStream(i);

			try
			{
                LoadFromStream(p);
			}
			finally
			{
				p.Dispose();
			}
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="PdfFontEmbedder"/> class by a another instance.
		/// </summary>
		/// <param name="source">The source instance.</param>
        public PdfFontEmbedder(
			PdfFontEmbedder source)
        {
            if (source == null)
                throw new System.ArgumentNullException(StringResolver.Decode(-75600037));

            // Takes fontSource, fontStream, metrics, font, path and size from the source.
            // embedMode, usedChars, glyphChars and all dictionaries keep their default values, so
            // BuildFontObjects has to run on this instance before it can be written.
            fontSource = source.fontSource;
            fontStream = source.fontStream;
            metrics = source.GetFontMetrics();
            font = ((FontProgram2)source).__nbefedc2feae81c287effdb60();
            fontPath = source.GetFontPath();
            size = ((FontProgram2)source).__na7761d132d7a6bacfa1d945d();
        }

        #endregion

        #region ===================================== GET SET ========================================

        #region ===================================== SIZE ========================================
        private static object syncRoot = new object();
        /// <summary>
        /// Gets the size.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public float __na7761d132d7a6bacfa1d945d()
        {
            return size;
        }

        System.Drawing.Font FontProgram2.__nbefedc2feae81c287effdb60()
        {
            return font;
        }

        internal bool GetNoSubsetTag()
        {
            return noSubsetTag;
        }

        internal void SetNoSubsetTag(bool value)
        {
            noSubsetTag = value;
        }

        #endregion
        #region ===================================== FONTDESCRIPTOR ========================================

        /// <summary>
        /// Gets the font descriptor.
        /// </summary>
        /// <returns>The font descriptor object.</returns>
        [System.Runtime.CompilerServices.SpecialName]
        public FontProperties2 Descriptor() 
        {
            return fontDescriptor;
        }
        #endregion
        #region ===================================== GET FONTSOURCE, FONTPATH ========================================
        internal FontSubsetter2 GetFontReader()
		{
            return fontSource;
		}

		internal string GetFontPath()
		{
            return fontPath;
        }
        #endregion
        #region ===================================== GET FONT METRICS ========================================

        /// <summary>
        /// Gets the font metrics.
        /// </summary>
        internal LayoutState GetFontMetrics()
        {
            return metrics;
        }
        #endregion
        #region ============================= GET SET EMBED MODE ========================================

        internal FontEmbedMode GetEmbedMode()
		{
            return embedMode;
        }

        internal void SetEmbedMode(FontEmbedMode value)
		{
            embedMode = value;
        }
        #endregion
        #region ===================================== GET SET EMBEDDABLE ========================================

        internal bool IsEmbeddable()
		{
            return embeddable;
        }

        internal void SetEmbeddable(bool value)
        {
            embeddable = value;
        }

        #endregion
        #endregion

        #region ===================================== PUBLIC ========================================

        #region =================================== USED CHARS ==============================================

        /// <summary>
        /// Records every char of the text as used. For "aab" the set gains 'a' and 'b' once each.
        /// An empty string only creates the set.
        /// </summary>
        public void AddCharsFromString(string text)
		{
            if (text == null)
                throw new System.ArgumentNullException(StringResolver.Decode(-75600042));

            // The set is created lazily here. WriteFontData also creates it, so later code can
            // count on it after either call.
            if (usedChars == null)
                usedChars = new System.Collections.Concurrent.ConcurrentDictionary<char, char>();

            for (int i = 0; i < text.Length; i++)
            {
                char p = text[i];
                usedChars[p] = '\0';
            }
        }


        /// <summary>
        /// Converts raw glyph codes to chars through fontSource and records them. Codes with no
        /// glyph cell are skipped without error.
        /// </summary>
        public void AddGlyphCodes(ushort[] codes)
        {
			if (codes == null)
				throw new System.ArgumentNullException(StringResolver.Decode(-75600019));

			if (usedChars == null)
				usedChars = new System.Collections.Concurrent.ConcurrentDictionary<char, char>();

			for (var i = 0; i < codes.Length; i++)
			{
				int p = codes[i];
				GlyphCell s = fontSource.LookupCodeGlyph(p);

				if (s.IsEmpty())
					continue;

				// The cell's Flags value is cast to a char and used as the key, so the set holds
				// chars even though the input was glyph codes.
				char x = (char)s.Flags;
				usedChars[x] = '\0';
			}

			// The returned array is discarded. The call matters for its side effect of refilling
			// glyphIndexes from the updated usedChars.
			if (!noSubsetTag)
				BuildWidthsArray();
		}

        /// <summary>
        /// Registers the glyph for each char of the text, keyed by glyph id, so two chars that map
        /// to one glyph leave a single entry. The byGlyph argument is not read.
        /// </summary>
        internal void RegisterGlyphs(string text, bool byGlyph)
        {
            if (glyphChars == null)
                glyphChars = new System.Collections.Generic.Dictionary<int, Glyph>();

            for (int i = 0; i < text.Length; i++)
            {
                char p = text[i];
                GlyphCell s = fontSource.LookupCharGlyph(p);

                if (s.GlyphId <= -1)   //the character has no mapped glyph
                    continue;

                // A later char with the same glyph id replaces the earlier entry. The cell's
                // Cluster value becomes the Glyph's width value.
                glyphChars[s.GlyphId] = new Glyph(s.Flags, s.GlyphId, (float)s.Cluster);
            }
        }

        /// <summary>
        /// Same as RegisterGlyphs, but looks up cells by glyph code and also skips empty cells
        /// before checking the id.
        /// </summary>
        internal void RegisterGlyphCodes(ushort[] codes, bool byGlyph)
        {
            if (glyphChars == null)
                glyphChars = new System.Collections.Generic.Dictionary<int, Glyph>();

            for (int i = 0; i < codes.Length; i++)
            {
                GlyphCell s = fontSource.LookupCodeGlyph((int)codes[i]);

                if (s.IsEmpty())
                    continue;

                if (s.GlyphId <= -1)   //the character has no mapped glyph
                    continue;

                glyphChars[s.GlyphId] = new Glyph(s.Flags, s.GlyphId, (float)s.Cluster);
            }
		}

        /// <summary>
        /// Copies a shaped run's glyphs into glyphChars under their own ids. This overwrites
        /// entries made by RegisterGlyphs for the same ids, and making glyphChars non-null switches
        /// the writers to the glyph paths.
        /// </summary>
        internal void LoadGlyphEntries(GlyphRun run)
        {
            if (glyphChars == null)
                glyphChars = new System.Collections.Generic.Dictionary<int, Glyph>();

            foreach (var glyph in run.GetGlyphs())
                glyphChars[glyph.GetId()] = glyph;
        }
		#endregion

		#region ===================================== DICTIONARY ========================================
		/// <summary>
		/// Returns null before BuildFontObjects has run and after the closing method.
		/// </summary>
		public PdfObject2 __nffea36ebd6d94073b979c77d()
		{
			return type0Dictionary;
		}
		#endregion

		#region ===================================== EQUALS ========================================

		/// <summary>
		/// Two fonts count as equal only when the other object is a PdfFont2. In unicode mode,
		/// fonts backed by System.Drawing fonts compare by name and style; otherwise, and for
		/// embeddable fonts, they compare by metrics name, flag bits and the first bytes of their
		/// streams.
		/// </summary>
		public bool __nbefedc2feae81c287effdb60(MeasuredText other)
		{
			bool c = false;
			PdfFont2 e = other as PdfFont2;

			if (e != null && e.IsUnicodeMode())
			{
				// Both sides must carry a System.Drawing font for this name-and-style comparison;
				// if either lacks one, the stream comparison below is used instead.
				if (font != null && e.GetFontProgram().__nbefedc2feae81c287effdb60() != null)
				{
					c = font.Name.Equals(e.GetFontProgram().__nbefedc2feae81c287effdb60().Name);
					bool i = font.Style == e.GetFontProgram().__nbefedc2feae81c287effdb60().Style;
					c &= i;
				}
				else
				{
					PdfFontEmbedder p = (PdfFontEmbedder)e.GetFontProgram();
					c = metrics.DisplayText.Equals(p.metrics.DisplayText);
					bool s = metrics.FlagBits == p.metrics.FlagBits;
					c &= s;

					if (c)
					{
						// The stream check runs only after names and flag bits already match,
						// which avoids reading streams for fonts that clearly differ.
						bool x = StreamsEqual(fontStream, p.fontStream);
						c &= x;
					}
				}
			}
			else if (e != null && IsEmbeddable())
			{
				// Reached for a non-unicode-mode PdfFont2 only when this instance is embeddable;
				// in every other case the result stays false.
				PdfFontEmbedder p = (PdfFontEmbedder)e.GetFontProgram();
				c = metrics.DisplayText.Equals(p.metrics.DisplayText);
				bool s = metrics.FlagBits == p.metrics.FlagBits;
				c &= s;

				if (c)
				{
					bool x = StreamsEqual(fontStream, p.fontStream);
					c &= x;
				}
			}

			return c;
		}

		/// <summary>
		/// Returns false when either stream is null or unreadable, so path-based fonts never match
		/// through this check. Otherwise it needs equal lengths and equal bytes over at most the
		/// first 1024 bytes.
		/// </summary>
		private bool StreamsEqual(System.IO.Stream a, System.IO.Stream c)
		{
            if (a != null && a.CanRead && c != null && c.CanRead)
			{
                if (a.Length != c.Length)
					return false;

				// Both positions are rewound here and left wherever the comparison stops, so
				// callers cannot rely on the stream position afterwards.
				a.Position = 0;
				c.Position = 0;

                // Only a prefix is compared: for two 5000-byte streams, just bytes 0 to 1023 are
                // checked.
                long e = a.Length > 1024 ? 1024 : a.Length;

				for (int i = 0; i < e; i++)
				{
                    int p = a.ReadByte();

                    // When a and c are the same stream, reading from a also moves c, so the
                    // positions match after the first byte and the method returns true.
                    if (a.Position == c.Position)
						return true;

                    int s = c.ReadByte();

					if (p.CompareTo(s) != 0)
						return false;
				}

				return true;
			}
			
			return false;
			}
		#endregion

		#region ===================================== CREATE FONT DICTIONARIES ========================================

		/// <summary>
		/// Builds every PDF object for the font. The order matters: streams and the descriptor
		/// holder first, then reader, load, metrics, descriptor values and name, and only then the
		/// dictionaries, because those read fontName and reference fontDataStream,
		/// cidFontDictionary and descriptorDictionary. Content that depends on the used chars is
		/// produced later by the write handlers.
		/// </summary>
		public void BuildFontObjects()
		{
			type0Dictionary = new PropertyBag3();
			fontDataStream = new PdfStream2();
			unicodeMapStream = new PdfStream2();

			// The glyph-set stream exists only for conformance levels other than None and
			// Pdf_X1A2001. Its handler and the descriptor handler that references it use the same
			// test.
			if (PdfDocument2.conformance != PdfConformance.None)
			{
				if (PdfDocument2.conformance != PdfConformance.Pdf_X1A2001)
				{ cidSetStream = new PdfStream2(); }
			}

			cidFontDictionary = new PropertyBag3();
			fontDescriptor = new FontProperties2();

			// The normal path reopens the font source. After LoadFontSource switched to a registry
			// file, that file is reopened instead; if the path is no longer found, fontSource
			// keeps its current reader.
			if (!useFileReader)
			{
				var io = OpenFontReader();
				fontSource.SetReader(io);
			}
			else
			{
				string path = FindFontFilePath(font);

				if (path != null)
				{
					var br = new System.IO.BinaryReader(new System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read), FontSubsetter2.SingleByteEncoding);
					fontSource.SetReader(br);
					useFileReader = false;
				}
			}

			// Load must run before GetRenderState, FillDescriptor and CreateFontName, which all
			// read data that Load prepares.
			fontSource.Load();

			metrics = fontSource.GetRenderState();

			FillDescriptor();

			// The name is generated once here. Its generated prefix differs between builds, so
			// every dictionary must reuse this field rather than building a new name.
			fontName = CreateFontName();

			if (PdfDocument2.conformance != PdfConformance.None && PdfDocument2.conformance != PdfConformance.Pdf_X1A2001)
				AttachCidSetHandler();

			// The CID font dictionary must exist before BuildType0Dictionary, which references it
			// in subset mode. It also creates descriptorDictionary, which the type 0 write handler
			// reads.
			BuildCidFontDictionary();
			AttachUnicodeMapHandler();
			BuildType0Dictionary();
			AttachFontDataHandler();
		}
		#endregion

		#region ===================================== GLYPH INDEX ========================================
		/// <summary>
		/// Delegates straight to fontSource, so it fails once the closing method has cleared
		/// fontSource.
		/// </summary>
		public int __nbefedc2feae81c287effdb60(char a)
		{
			return fontSource.GetGlyphIndex(a);
		}

		/// <summary>
		/// Returns the sum of the glyph indexes of all chars. For example, two chars with indexes
		/// 36 and 37 give 73, and an empty string gives 0.
		/// </summary>
		public int __nbefedc2feae81c287effdb60(string a)
		{
			if (a == null)
                throw new System.ArgumentNullException(StringResolver.Decode(-75600008));

			int c = 0;

			for (int i = 0, l = a.Length; i < l; i++)
			{
				char p = a[i];
				var inc = ((FontProgram2)this).__nbefedc2feae81c287effdb60(p);
				c += inc;
			}

			return c;
		}
		#endregion

		#region ===================================== CLOSE ========================================

		/// <summary>
		/// Tears down what BuildFontObjects and the load methods set up. Handlers are removed under
		/// the same conditions they were added, then content is cleared and references are dropped.
		/// fontStream is only dereferenced and never disposed, so the caller keeps ownership of it.
		/// </summary>
		public void __n2c0037c56ea84efbad8ff9b4()
        {
			if (type0Dictionary != null)
			{
				if (!IsEmbeddable())
                {
		            // Removing works with a new delegate, because delegates compare equal when
		            // they have the same target and method.
		            type0Dictionary.RemoveChangingHandler(new FrameHandler(OnType0Writing));
                }
                type0Dictionary.Clear5();
                type0Dictionary = null;
			}

			if (descriptorDictionary != null)
			{
                // Mirrors the conformance test in BuildCidFontDictionary, so the handler is
                // removed only where it was added.
                if (PdfDocument2.conformance != PdfConformance.None && PdfDocument2.conformance != PdfConformance.Pdf_X1A2001)
				{
					descriptorDictionary.RemoveChangingHandler(new FrameHandler(OnDescriptorWriting));
				}

                descriptorDictionary.Clear5();
                descriptorDictionary = null;
			}

			if (cidFontDictionary != null)
			{
                cidFontDictionary.RemoveChangingHandler(new FrameHandler(OnCidFontWriting));
                cidFontDictionary.Clear5();
                cidFontDictionary = null;
			}

            if (fontDataStream != null)
			{
                fontDataStream.RemoveChangingHandler(new FrameHandler(OnFontDataWriting));
                fontDataStream.ClearContent();
                fontDataStream = null;
			}

            if (unicodeMapStream != null)
			{
                unicodeMapStream.RemoveChangingHandler(new FrameHandler(OnUnicodeMapWriting));
                unicodeMapStream.ClearContent();
                unicodeMapStream = null;
			}

            if (cidSetStream != null)
			{
                cidSetStream.RemoveChangingHandler(new FrameHandler(OnCidSetWriting));
                cidSetStream.ClearContent();
                cidSetStream = null;
			}

            // After this point fontSource is null, so BuildFontObjects, the glyph index overloads
            // and the Add methods can no longer be used on this instance.
            if (fontSource != null)
			{
                fontSource.Release();
                fontSource = null;
			}

            if (usedChars != null)
			{
                usedChars.Clear();
                usedChars = null;
			}


			if (fontStream != null)
			{
				fontStream = null;
			}

			fontPath = null;
			fontDescriptor = null;  
			fontName = null;
		}
		#endregion
		#endregion

		#region ===================================== PRIVATE ========================================
		/// <summary>
		/// Builds fontSource from the font, stream or path. If the name the font reports differs
		/// from the family name of the System.Drawing font, it rebuilds fontSource from the font
		/// file found in the registry and sets useFileReader, so BuildFontObjects reopens the same
		/// file.
		/// </summary>
		private void LoadFontSource()
        {
            // OpenFontReader returns null only on .NET Core when no font file is found. using
            // accepts a null reader, and only this first reader is disposed at the end of the
            // block.
            using (System.IO.BinaryReader im = OpenFontReader())
            {
                if (im == null)
                {
                    if (isNetCore)
                    {
                        // On .NET Core a font without a file is swapped for a substitute of the
                        // same size and style, and every later step uses the substitute.
                        font = new System.Drawing.Font(StringResolver.Decode(-75599410), font.Size, font.Style);
                        var im2 = OpenFontReader();
                        fontSource = new FontSubsetter2(im2, font, isNetCore);
                    }
                    else
                    {
                        fontSource = new FontSubsetter2(im, font, isNetCore);
                    }
                }
                else
                {
                    fontSource = new FontSubsetter2(im, font, isNetCore);
                }

                metrics = fontSource.GetRenderState();

                // A mismatch means the data loaded does not belong to the requested face. The
                // registry file lookup then decides whether to reload; with no file found, the
                // first load is kept.
                if (font != null && metrics.DisplayText != font.FontFamily.Name.ToString())
                {
                    string path = FindFontFilePath(font);

                    if (path != null)
                    {
                        useFileReader = true;
                        var br = new System.IO.BinaryReader(new System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read), FontSubsetter2.SingleByteEncoding);

                        fontSource = new FontSubsetter2(br, font);
                        metrics = fontSource.GetRenderState();
                    }
                }
            }
        }

        /// <summary>
        /// Chooses the font bytes in fixed precedence: the System.Drawing font (GDI data, or a
        /// registry file on .NET Core), then fontStream rewound to 0, then the file at fontPath. It
        /// returns null only on .NET Core when no file is found.
        /// </summary>
        private System.IO.BinaryReader OpenFontReader()
        {
            System.IO.Stream stream = null;

            if (font != null)
            {
                if (!isNetCore)
                {
                    stream = ExtractFontData(font);
                }
                else
                {
                    stream = OpenFontFileStream(font);

                    if (stream == null)
                        return null;
                }
            }
            else if (fontStream != null)
            {
                stream = fontStream;

                // The stream is rewound only when it is readable, so a reader over a closed stream
                // still gets created.
                if (stream.CanRead)
                    stream.Position = 0;
            }
            else
            {
                try
                {
                    stream = new System.IO.FileStream(fontPath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read);
                }
                catch (System.Exception)
                {
                    // Any failure to open the path is rethrown as a plain Exception whose message
                    // includes fontPath; the original exception is not attached.
                    throw new System.Exception(StringResolver.Decode(-75600009) + fontPath + StringResolver.Decode(-75600100));
                }
            }

            // Every reader uses FontSubsetter2.SingleByteEncoding, so text read from the font maps
            // one byte to one char.
            return new System.IO.BinaryReader(stream, FontSubsetter2.SingleByteEncoding);
        }

        /// <summary>
        /// Returns null both when no registry entry exists and when the entry resolves to an empty
        /// path.
        /// </summary>
        private System.IO.Stream OpenFontFileStream(System.Drawing.Font sourceFont)
        {
            string path = FindFontFilePath(font);

            if (path != null)
            {
                if (path != string.Empty)
                {
                    return new System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read);
                }
            }

            return null;
        }

        /// <summary>
        /// Looks up a font file through the registry under LocalMachine. It tries the name with
        /// bold and italic suffixes, then the plain name, and on .NET Core a regex scan of all
        /// value names. It returns the path joined to the system Fonts folder, or null when nothing
        /// is found.
        /// </summary>
        private string FindFontFilePath(System.Drawing.Font sourceFont)
        {
            string name;
            Microsoft.Win32.RegistryKey targetKey = null;
            name = sourceFont.Name;
            // The value name is built from the family name, then a bold suffix, then an italic
            // suffix, then a common ending. A bold italic face therefore gets both suffixes in
            // that order.
            if (sourceFont.Bold)
            { name += StringResolver.Decode(-75599403); }
            if (sourceFont.Italic)
            { name += StringResolver.Decode(-75599391); }
            name += StringResolver.Decode(-75599373);
            // A second registry key is tried only when the first cannot be opened.
            targetKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringResolver.Decode(-75599487));

            if (targetKey == null)
            {
                targetKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringResolver.Decode(-75599538));
            }

            string fontsFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Fonts);
            string path;
            // string.Empty is the default when the value is missing, so the fallback below starts
            // on an empty result.
            path = targetKey.GetValue(name, string.Empty) as string;

            if (string.IsNullOrEmpty(path))
            {
                // The second lookup drops the style suffixes. A bold request can therefore resolve
                // to the regular face's file when no styled entry exists.
                path = targetKey.GetValue(sourceFont.Name + StringResolver.Decode(-75599373), string.Empty) as string;

                if (isNetCore && path == string.Empty)
                {
                    string suffix = string.Empty;

                    // The font name is escaped before it goes into the pattern, so characters such
                    // as '+' or '.' in a name match literally. The first matching value name wins.
                    System.Text.RegularExpressions.Regex regex = new System.Text.RegularExpressions.Regex(StringResolver.Decode(-75599504) + System.Text.RegularExpressions.Regex.Escape(sourceFont.Name) + StringResolver.Decode(-75599610) + suffix + StringResolver.Decode(-75599571), System.Text.RegularExpressions.RegexOptions.Compiled);
                    foreach (string target in targetKey.GetValueNames())
                    {
                        System.Text.RegularExpressions.Match match = regex.Match(target);
                        if (match.Success)
                        {
                            name = match.Value;
                            break;
                        }
                    }

                    path = targetKey.GetValue(name, string.Empty) as string;
                }
            }

            targetKey.Close();

            if (path != null && path != string.Empty)
            {
                // Registry values usually hold a bare file name. Path.Combine returns the value
                // unchanged when it is already a rooted path.
                return System.IO.Path.Combine(fontsFolder, path);
            }

            return null;
        }


        /// <summary>
        /// Gets the whole font file from GDI. When auto-compress is on, the result is cached per
        /// Font in the thread cache, so repeat calls for the same font skip the GDI round trip.
        /// </summary>
        private System.IO.Stream ExtractFontData(System.Drawing.Font sourceFont)
		{
			if (sourceFont == null)
				throw new System.ArgumentNullException(StringResolver.Decode(-75600096));

			if (PdfDocument2.GetAutoCompress() && PdfDocument2.GetThreadCache().akbo().ContainsKey(sourceFont))
				return new System.IO.MemoryStream(PdfDocument2.GetThreadCache().akbo()[sourceFont]);

			uint dataSize;
			nint hdc, hfont, oldFont;
			// A display device context is created and the font selected into it, because
			// GetFontData reads from the font currently selected in a DC.
			hdc = GdiNativeMethods.CreateDC(StringResolver.Decode(-75600190), null, null, System.IntPtr.Zero);
			hfont = sourceFont.ToHfont();
			oldFont = GdiNativeMethods.SelectObject(hdc, hfont);
			byte[] bytes;
			try
			{
            // Table 0 with a null buffer asks GDI for the size of the entire font file. The second
            // call below then fills a buffer of exactly that size.
            dataSize = GdiNativeMethods.GetFontData(hdc, 0u, 0u, null, 0u);

			// GetFontData reports failure as 0xFFFFFFFF, which is UInt32.MaxValue. The last error
			// is fetched, and a FontException is thrown in its place.
			if (dataSize == System.UInt32.MaxValue)
			{
				KernelNativeMethods.GetLastError();
				throw new FontException(StringResolver.Decode(-75600164));
			}

			bytes = new byte[(int)dataSize];
			dataSize = GdiNativeMethods.GetFontData(hdc, 0u, 0u, bytes, dataSize);

			if (dataSize == System.UInt32.MaxValue)
			{
				KernelNativeMethods.GetLastError();
				throw new FontException(StringResolver.Decode(-75600164));
			}

			}
			finally
			{
			// The old font is selected back into the DC before the font handle and the DC are
			// deleted.
			GdiNativeMethods.SelectObject(hdc, oldFont);
			GdiNativeMethods.DeleteObject(hfont);
			GdiNativeMethods.DeleteDC(hdc);
			}

			// The cache is checked again under the lock, so when two threads extract the same
			// font, only the first adds its bytes and Add never sees a duplicate key.
			if (PdfDocument2.GetAutoCompress())
			{
				lock (PdfDocument2.GetThreadCache())
				{
					if (!PdfDocument2.GetThreadCache().akbo().ContainsKey(sourceFont))
						PdfDocument2.GetThreadCache().akbo().Add(sourceFont, bytes);
				}
			}

			// The returned stream is not writable, so the cached byte array cannot be changed
			// through it.
			return new System.IO.MemoryStream(bytes, 0, bytes.Length, false);
        }

        /// <summary>
        /// Builds fontSource and metrics from the in-memory copy. Disposing the reader at the end
        /// of the using block also disposes that copy.
        /// </summary>
        private void LoadFromStream(System.IO.Stream stream)
        {
            using (System.IO.BinaryReader br = new System.IO.BinaryReader(stream, FontSubsetter2.SingleByteEncoding))
            {
                fontSource = fontType != string.Empty ? new FontSubsetter2(br, fontType) : new FontSubsetter2(br);
                metrics = fontSource.GetRenderState();
            }
        }
        #region ===================================== DESCRIPTOR ========================================

        /// <summary>
        /// Copies render-state metrics into fontDescriptor, which BuildFontObjects creates just
        /// before. Spacing replaces Ascent as the left value only for one specific font name, and
        /// only when the two differ.
        /// </summary>
        private void FillDescriptor()
        {
            LayoutState gs = fontSource.GetRenderState();

            if (font != null && font.Name == StringResolver.Decode(-75600266) && gs.Spacing != gs.Ascent)
            {
                fontDescriptor.leftSpacingUnits = gs.Spacing;
            }
            else
            {
                fontDescriptor.leftSpacingUnits = gs.Ascent;
            }

            fontDescriptor.rightSpacingUnits = gs.Descent;
            // Worked example: Ascent 905, Descent -212 and GlyphIndex 33 give 905 + 212 + 33 =
            // 1150.
            fontDescriptor.lineHeight = gs.Ascent - gs.Descent + gs.GlyphIndex;
            fontDescriptor.fontName = gs.DisplayText;
            fontDescriptor.fontStyleName = gs.SourceText;
            fontDescriptor.fontSize = size;
            fontDescriptor.SetContainer(new IntSequence(gs.ClusterMap));
            fontDescriptor.topSpacingUnits = gs.GlyphIndex;
            fontDescriptor.tracking = gs.Width;
            fontDescriptor.kerning = gs.Height;
            fontDescriptor.isDirty = gs.HasPrimaryFlag();
        }
        #endregion

        #region ===================================== ADD FONT STREAM ==================================
        private void AttachFontDataHandler()
        {
            fontDataStream.AddChangingHandler(new FrameHandler(OnFontDataWriting));
        }

        /// <summary>
        /// Produces the embedded font bytes when fontDataStream is written. Subset mode uses
        /// usedChars unless glyphChars exists, CFF-marked fonts embed their table stream, and
        /// everything else embeds the full font read through OpenFontReader.
        /// </summary>
        private void WriteFontData()
        {
            byte[] bytes = null;

            // The set is created if missing, so BuildSubsetFromMap always gets a dictionary, even
            // when no text was added.
            usedChars = usedChars == null ? new System.Collections.Concurrent.ConcurrentDictionary<char, char>() : usedChars;

            // The table reader is called with 0 before any branch reads from fontSource.
            fontSource.GetTableReader().aejf(0L);

            // This subset branch needs a source font or substitution chars, and needs glyphChars
            // to be null. When glyphChars was created but left empty, control falls through to the
            // whole-font branches.
            if (embedMode == FontEmbedMode.Subset && (fontSource.GetSourceFont() != null || containsSubstitutionChars) && glyphChars == null)
            {
                // CFF-marked fonts are embedded from their table stream rather than subset here,
                // and the stream gets an extra name entry.
                if (metrics.IsMarked && fontSource.IsCffFont)
                {
                    System.IO.Stream s = GetFontReader().OpenTableStream();
                    bytes = new byte[s.Length];
                    s.Read(bytes, 0, bytes.Length);
                    fontDataStream[StringResolver.Decode(-75527467)] = new PdfName(StringResolver.Decode(-75600065));
                }
                else
                {
                    bytes = fontSource.BuildSubsetFromMap(usedChars);
                }
                // When substitution chars are present, the subset bytes go through a second subset
                // by DocumentOptimizer for the same used chars.
                if (containsSubstitutionChars)
                {
                    DocumentOptimizer optimizer = new DocumentOptimizer();
                    bytes = optimizer.SubsetFontBytes(new System.IO.MemoryStream(bytes), usedChars);
                }
            }
            else if (embedMode == FontEmbedMode.Subset && glyphChars != null && glyphChars.Count > 0)
            {
                // The glyph path subsets by glyph id through BuildSubset, so glyphs without a
                // single char mapping, such as shaped runs, are kept.
                if (metrics.IsMarked && fontSource.IsCffFont)
                {
                    System.IO.Stream s = GetFontReader().OpenTableStream();
                    bytes = new byte[s.Length];
                    s.Read(bytes, 0, bytes.Length);
                    fontDataStream[StringResolver.Decode(-75527467)] = new PdfName(StringResolver.Decode(-75600065));
                }
                else
                {
                    bytes = fontSource.BuildSubset(glyphChars);
                }
            }
            else if (metrics.IsMarked && fontSource.IsCffFont)
            {
                // Reached when embedMode is not Subset, or when no subset input exists; a
                // CFF-marked font is then embedded whole from its table stream.
                System.IO.Stream s = GetFontReader().OpenTableStream();
                bytes = new byte[s.Length];
                s.Read(bytes, 0, bytes.Length);
                fontDataStream[StringResolver.Decode(-75527467)] = new PdfName(StringResolver.Decode(-75600065));
            }
            else
            {
                // Full embedding reads the entire font and also records its byte length as a
                // numeric entry on the stream.
                System.IO.Stream s = OpenFontReader().BaseStream;
                bytes = new byte[s.Length];
                fontDataStream[StringResolver.Decode(-75600133)] = new NumericValue(bytes.Length);
                s.Read(bytes, 0, (int)s.Length);

                // The stream is disposed only when fontStream is null.
                // When fontStream is set, the stream read here can be that same caller-owned
                // stream, so it stays open.
                if (fontStream == null)
                {
                    s.Dispose();
                }
            }

            // Content is cleared before appending, so a repeated write replaces the bytes instead
            // of doubling them.
            fontDataStream.ClearContent();
            fontDataStream.AppendBytes(bytes);
        }
        #endregion

        #region ===================================== TYPE0 FONT ========================================
        /// <summary>
        /// Fills the type 0 dictionary. Subset mode points to the CID font dictionary through a
        /// one-element descendants array; other modes carry an array, two numbers and their own
        /// descriptor directly.
        /// </summary>
        private void BuildType0Dictionary()
		{
            type0Dictionary.SetCacheBypassed(true);

			// Embeddable fonts get the array built from metrics.ClusterMap inline. Other fonts
			// instead register OnType0Writing, which adds the unicode map reference at write time.
			if (IsEmbeddable())
			{
                type0Dictionary[StringResolver.Decode(-75518509)] = new ObjectArray2(metrics.ClusterMap);
			}
			else
			{
                // The closing method removes this handler only when IsEmbeddable is false, which
                // matches this registration.
                type0Dictionary.AddChangingHandler(new FrameHandler(OnType0Writing));
			}

            type0Dictionary[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75596960));
            type0Dictionary[StringResolver.Decode(-75528016)] = new PdfName(fontName);
			
			// Subset mode adds two names and a descendants array; other modes add a second array,
			// the numbers 0 and 255, and a descriptor.
			if (embedMode == FontEmbedMode.Subset)
			{
                type0Dictionary[StringResolver.Decode(-75527467)] = new PdfName(StringResolver.Decode(-75528626));
                type0Dictionary[StringResolver.Decode(-75528045)] = new PdfName(StringResolver.Decode(-75528296));

                // The array is frozen after creation and holds one reference to cidFontDictionary,
                // which therefore must already exist.
                ObjectArray2 descendants = new ObjectArray2();
                ValueReference ci = new ValueReference(cidFontDictionary);
                descendants.SetFrozen(true);
                descendants.Add(ci);
				
                type0Dictionary[StringResolver.Decode(-75518283)] = descendants;
			}
            else
            {
                type0Dictionary[StringResolver.Decode(-75527467)] = new PdfName(StringResolver.Decode(-75528598));
                type0Dictionary[StringResolver.Decode(-75528045)] = new PdfName(StringResolver.Decode(-75517404));
                type0Dictionary[StringResolver.Decode(-75518509)] = new ObjectArray2(metrics.ClusterMap);
                type0Dictionary[StringResolver.Decode(-75518928)] = new NumericValue(0);
                type0Dictionary[StringResolver.Decode(-75518528)] = new NumericValue(255);

                // This descriptor is a separate object from descriptorDictionary, and it is not
                // included in the closing method's cleanup.
                PdfObject2 descriptor = CreateFontDescriptorDictionary();
                type0Dictionary[StringResolver.Decode(-75518369)] = new ValueReference(descriptor);
            }
		}
		#endregion

        #region ===================================== CID FONT ========================================
        /// <summary>
        /// Builds the CID font dictionary and creates descriptorDictionary. Its widths entry is
        /// added later by OnCidFontWriting, once the used chars are known.
        /// </summary>
        private void BuildCidFontDictionary()
		{
            cidFontDictionary.SetCacheBypassed(true);
            cidFontDictionary.AddChangingHandler(new FrameHandler(OnCidFontWriting));
            cidFontDictionary[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75596960));
            string subtype = StringResolver.Decode(-75518352);

            // The subtype defaults to one name and switches to another only when a reader exists
            // and the font is CFF.
            if (GetFontReader() != null)
            {
                if (GetFontReader().IsCffFont)
                    subtype = StringResolver.Decode(-75605522);
            }
			
            cidFontDictionary[StringResolver.Decode(-75527467)] = new PdfName(subtype);
            cidFontDictionary[StringResolver.Decode(-75528016)] = new PdfName(fontName);
            cidFontDictionary[StringResolver.Decode(-75518821)] = new PdfName(StringResolver.Decode(-75517994));
            cidFontDictionary[StringResolver.Decode(-75518917)] = new NumericValue(1000);

            descriptorDictionary = CreateFontDescriptorDictionary();

			// The descriptor handler is added only for conformance levels other than None and
			// Pdf_X1A2001, the same levels that create cidSetStream, so the handler has a stream
			// to reference.
			if (PdfDocument2.conformance != PdfConformance.None)
			{
				if (PdfDocument2.conformance != PdfConformance.Pdf_X1A2001)
				{
	                descriptorDictionary.AddChangingHandler(new FrameHandler(OnDescriptorWriting));
				}
			}

            cidFontDictionary[StringResolver.Decode(-75518369)] = new ValueReference(descriptorDictionary);
            // The system-info dictionary is set inline rather than by reference.
            PdfObject2 systemInfo = CreateCidSystemInfo();
            cidFontDictionary[StringResolver.Decode(-75518457)] = systemInfo;
        }
		#endregion

        #region ===================================== GLYPH INDEX ORDER ========================================
        /// <summary>
        /// usedChars must already exist, through AddCharsFromString, AddGlyphCodes or
        /// WriteFontData; otherwise this throws.
        /// </summary>
        internal int GetUsedCharCount()
		{
            return usedChars.Count;
		}

        /// <summary>
        /// The list is used as given only on the BuildWidthsArray paths that do not rebuild it.
        /// </summary>
        internal void SetGlyphMappings(System.Collections.Generic.List<GlyphCell> mappings)
		{
            glyphIndexes = mappings;
		}
        #endregion

		
        #region ===================================== UNICODE MAP ========================================
        private void AttachUnicodeMapHandler()
		{
            unicodeMapStream.AddChangingHandler(new FrameHandler(OnUnicodeMapWriting));
		}
		#endregion

        #region ===================================== CID SET ========================================
        private void AttachCidSetHandler()
		{
            cidSetStream.AddChangingHandler(new FrameHandler(OnCidSetWriting));
		}
		#endregion

        /// <summary>
        /// Writes the char-to-code map into unicodeMapStream. The char path is used only when chars
        /// exist and glyphChars is null; every other case goes to WriteGlyphUnicodeMap.
        /// </summary>
        private void WriteUnicodeMap()
        {
            if (usedChars != null && usedChars.Count > 0 && glyphChars == null)
            {
                System.Collections.Generic.Dictionary<int, int> w = fontSource.MapCharsToGlyphs(usedChars);

                if (w.Count > 0)
                {
                    int[] keys = new int[w.Count];
                    w.Keys.CopyTo(keys, 0);

                    // Keys are sorted, so the first and last elements give the lowest and highest
                    // codes for the range header.
                    System.Array.Sort(keys);

                    System.Collections.Generic.List<int> keyList = new System.Collections.Generic.List<int>(w.Keys.Count);
                    keyList.AddRange(w.Keys);

                    var keyCopy = keyList.ToArray();
                    System.Array.Sort(keyCopy);

                    int begin = keys[0];
                    int end = keys[keys.Length - 1];
                    string range = ToHexCode(begin) + ToHexCode(end) + StringResolver.Decode(-75751888);

                    System.Text.StringBuilder sb = new System.Text.StringBuilder(StringResolver.Decode(-75600701));
                    sb.Append(range);
                    sb.Append(StringResolver.Decode(-75600873));

                    int ct = 0;

                    // Entries are written in blocks of at most 100, each opened by its count, with
                    // a separator between blocks. For example, 250 keys give blocks of 100, 100
                    // and 50.
                    for (int m = 0; m < keys.Length; m++)
                    {
                        if (ct == 0)
                        {
                            if (m != 0)
                            { sb.Append(StringResolver.Decode(-75600835)); }

                            ct = System.Math.Min(100, keys.Length - m);
                            sb.Append(ct);
                            sb.Append(' ');
                            sb.Append(StringResolver.Decode(-75600448));
                        }

                        ct--;

                        int lastKey = keys[m];
                        // Each entry pairs a key with its mapped value from MapCharsToGlyphs,
                        // formatted by the resolved pattern.
                        sb.AppendFormat(StringResolver.Decode(-75600427), lastKey, w[lastKey]);
                    }

                    sb.Append(StringResolver.Decode(-75600504));

                    // When the map is empty, nothing is written and any earlier content stays.
                    unicodeMapStream.ClearContent();
                    unicodeMapStream.AppendString(sb.ToString());
                }
            }
            else
            {
                WriteGlyphUnicodeMap();
            }
        }

        /// <summary>
        /// Writes the map from glyphChars. Each glyph maps to its single code point, or to the hex
        /// of all its chars when there is no single one, so ligatures map to several chars.
        /// </summary>
        private void WriteGlyphUnicodeMap()
        {
            // Used chars are merged first, so chars added as text also get map entries. glyphChars
            // must be non-null by the time Count is read.
            MergeUsedCharsIntoGlyphs();

            if (glyphChars.Count > 0)
            {
                int[] keys = new int[glyphChars.Count];
                glyphChars.Keys.CopyTo(keys, 0);

                System.Array.Sort(keys);
                int begin = keys[0];
                int end = keys[keys.Length - 1];
                string range = ToHexCode(begin) + ToHexCode(end) + StringResolver.Decode(-75751888);

                System.Text.StringBuilder sb = new System.Text.StringBuilder(StringResolver.Decode(-75600701));
                sb.Append(range);
                sb.Append(StringResolver.Decode(-75600873));

                int ct = 0;

                for (int m = 0; m < keys.Length; m++)
                {
                    if (ct == 0)
                    {
                        if (m != 0)
                        { sb.Append(StringResolver.Decode(-75600835)); }

                        ct = System.Math.Min(100, keys.Length - m);
                        sb.Append(ct);
                        sb.Append(' ');
                        sb.Append(StringResolver.Decode(-75600448));
                    }

                    ct--;

                    int lastKey = keys[m];
                    sb.AppendFormat(StringResolver.Decode(-75600551), lastKey);
                    Glyph ug = glyphChars[lastKey];

                    // A code point of -1 marks a glyph without a single code point; its chars are
                    // then written one after another inside angle brackets.
                    if (ug.GetCodePoint() != -1)
                    {
                        sb.AppendFormat(StringResolver.Decode(-75600538), ug.GetCodePoint());
                    }
                    else
                    {
                        System.Text.StringBuilder hex = new System.Text.StringBuilder();
                        hex.Append('<');

                        foreach (char item in ug.GetChars())
                        {
                            hex.AppendFormat(StringResolver.Decode(-75600521), (int)item);
                        }

                        hex.Append(StringResolver.Decode(-75600639));
                        sb.Append(hex.ToString());
                    }
                }

                sb.Append(StringResolver.Decode(-75600504));
                unicodeMapStream.ClearContent();
                unicodeMapStream.AppendString(sb.ToString());
            }
        }


        #region ===================================== CID SYSTEM INFO ========================================
        /// <summary>
        /// Builds the inline system-info dictionary with two fixed text entries and the number 0.
        /// </summary>
        private PdfObject2 CreateCidSystemInfo()
        {
            var info = new PropertyBag3();
            info[StringResolver.Decode(-75518421)] = new TextValue(StringResolver.Decode(-75517990));
            info[StringResolver.Decode(-75518406)] = new TextValue(StringResolver.Decode(-75517994));
            info[StringResolver.Decode(-75518411)] = new NumericValue(0);
            return info;
        }
        #endregion


        #region ===================================== FONT DESCRIPTOR ========================================

        /// <summary>
        /// Builds a descriptor dictionary from the current render state. fontName and
        /// fontDataStream must already be set, so it may only run inside BuildFontObjects after
        /// CreateFontName.
        /// </summary>
        private PropertyBag3 CreateFontDescriptorDictionary()
        {
            var descriptor = new PropertyBag3();
            var gs = fontSource.GetRenderState();
            descriptor.SetCacheBypassed(true);
            descriptor[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75518369));
            descriptor[StringResolver.Decode(-75597650)] = new PdfName(fontName);
            descriptor[StringResolver.Decode(-75605507)] = new NumericValue(ComputeFlags());
            descriptor[StringResolver.Decode(-75597708)] = ObjectArray2.FromRectangle(GetFontBoundingBox());
            // Index 32 of ClusterMap is read three times in this method, so ClusterMap must have
            // at least 33 entries.
            descriptor[StringResolver.Decode(-75597745)] = new NumericValue(gs.ClusterMap[32]);
            // Fonts with the primary flag get 160 here; all others get their Scale value.
            descriptor[StringResolver.Decode(-75597624)] = new NumericValue(gs.HasPrimaryFlag() ? 160 : gs.Scale);
            descriptor[StringResolver.Decode(-75597639)] = new NumericValue(gs.AdvanceWidth);
            descriptor[StringResolver.Decode(-75597582)] = new NumericValue(gs.OffsetX);
            descriptor[StringResolver.Decode(-75597742)] = new NumericValue(gs.Spacing);
            descriptor[StringResolver.Decode(-75597713)] = new NumericValue(gs.Leading);
            descriptor[StringResolver.Decode(-75597668)] = new NumericValue(gs.OffsetY);
            descriptor[StringResolver.Decode(-75597616)] = new NumericValue(gs.ClusterMap[32]);

            // Embeddable fonts get no font file reference. Otherwise the key depends on
            // metrics.IsMarked, and both keys point to the same fontDataStream.
            if (!embeddable)
            {
                if (metrics.IsMarked)
                {
                    descriptor[StringResolver.Decode(-75518968)] = new ValueReference(fontDataStream);
                }
                else
                {
                    descriptor[StringResolver.Decode(-75518368)] = new ValueReference(fontDataStream);
                }
            }

            descriptor[StringResolver.Decode(-75597597)] = new NumericValue(gs.ClusterMap[32]);
            descriptor[StringResolver.Decode(-75597694)] = new NumericValue(0);
            descriptor[StringResolver.Decode(-75597628)] = new NumericValue(0);

            return descriptor;
        }

        /// <summary>
        /// Rejects a null name with ArgumentNullException and an empty name with
        /// ArgumentOutOfRangeException. Otherwise it runs a fixed chain of substring replacements
        /// in order, so a later replacement sees the output of earlier ones.
        /// </summary>
        private string SanitizeFontName(string name)
        {
            string value = name;

            if (value == null)
                throw new System.ArgumentNullException(StringResolver.Decode(-75600610));

            string text = name;

            if (text == string.Empty)
                throw new System.ArgumentOutOfRangeException(StringResolver.Decode(-75600619), StringResolver.Decode(-75600608));

            string sanitized = name.Replace(StringResolver.Decode(-75670664), StringResolver.Decode(-75601215))
                            .Replace(StringResolver.Decode(-75670783), StringResolver.Decode(-75601185))
                            .Replace(StringResolver.Decode(-75684667), StringResolver.Decode(-75601195))
                            .Replace(StringResolver.Decode(-75684651), StringResolver.Decode(-75601181))
                            .Replace(StringResolver.Decode(-75684075), StringResolver.Decode(-75601159))
                            .Replace(StringResolver.Decode(-75684059), StringResolver.Decode(-75601161))
                            .Replace(StringResolver.Decode(-75684643), StringResolver.Decode(-75601267))
                            .Replace(StringResolver.Decode(-75684635), StringResolver.Decode(-75601253))
                            .Replace(StringResolver.Decode(-75671065), StringResolver.Decode(-75601263))
                            .Replace(StringResolver.Decode(-75684130), StringResolver.Decode(-75601233))
                            .Replace(StringResolver.Decode(-75665965), StringResolver.Decode(-75526424));

            return sanitized;
        }

        /// <summary>
        /// Builds the font name. In subset mode without noSubsetTag, a generated prefix and '+'
        /// come before the render state's SourceText. Embeddable fonts use SourceText alone, and an
        /// empty result falls back to DisplayText before sanitizing.
        /// </summary>
        private string CreateFontName()
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            RandomSource random = new RandomSource();
            bool legacy = PdfDocument2.legacyMode;

            if (embedMode == FontEmbedMode.Subset)
            {
                if (!noSubsetTag)
                {
                    // Legacy mode derives a three-char tag from the size of the thread-cache font
                    // table instead of random letters.
                    if (legacy)
                    {
                        sb.Append(StringResolver.Decode(-75601243));
                        string str = string.Empty;
                        int count = PdfDocument2.GetThreadCache().akbo().Count;
                        int j = 0;
                        // With an empty cache, the tag is the first char of the resolved alphabet
                        // repeated three times.
                        if (count == 0)
                        {
                            str = StringResolver.Decode(-75600378)[0].ToString() + StringResolver.Decode(-75600378)[0].ToString() + StringResolver.Decode(-75600378)[0].ToString();
                        }
                        else
                        {
                            // The loop stops at the count-th combination in A..Z order. A count of
                            // 1 gives "AAA" and a count of 2 gives "AAB". Counts above 17576 leave
                            // the tag at "ZZZ".
                            for (char c1 = 'A'; c1 <= 'Z'; c1++)
                            {
                                for (char c2 = 'A'; c2 <= 'Z'; c2++)
                                {
                                    for (char c3 = 'A'; c3 <= 'Z'; c3++)
                                    {
                                        str = c1.ToString() + c2.ToString() + c3.ToString();

                                        j++;
                                        if (j == count)
                                        { break; }
                                    }
                                    if (j == count)
                                    { break; }
                                }
                                if (j == count)
                                { break; }
                            }
                        }
                        sb.Append(str);
                    }
                    else
                    {
                        // Otherwise the tag is six chars, each picked by random.Next(26) from the
                        // resolved alphabet, so names differ between builds.
                        for (int j = 0; j < 6; j++)
                        {
                            var i0 = random.Next(26);
                            sb.Append(StringResolver.Decode(-75600378)[i0]);
                        }
                    }
                    sb.Append('+');
                }
                sb.Append(fontSource.GetRenderState().SourceText);
            }
            else
            {
                sb.Append(fontSource.GetRenderState().SourceText);
            }

            // Embeddable fonts discard whatever was built above and use SourceText only.
            if (IsEmbeddable())
            {
                sb = new System.Text.StringBuilder();
                sb.Append(fontSource.GetRenderState().SourceText);
            }

            string name = sb.ToString();

			if (name == string.Empty)
			{
                name = fontSource.GetRenderState().DisplayText;
			}

            name = SanitizeFontName(name);
            return name;
        }

        /// <summary>
        /// Builds the glyph widths array.
        /// </summary>
        /// <returns>The widths array.</returns>
        public ObjectArray2 BuildWidthsArray()
        {
            // Builds the widths array. With used chars and no glyphChars, it groups consecutive
            // glyph ids, or writes per-glyph entries when noSubsetTag is set. Otherwise it falls
            // back to BuildWidthsFromGlyphs, which also covers a null or empty usedChars.
            ObjectArray2 widths = null;

            if (usedChars != null)
            {
                if (usedChars.Count > 0 && glyphChars == null)
                {
                    widths = new ObjectArray2();

                    if (glyphIndexes == null)
                        glyphIndexes = new System.Collections.Generic.List<GlyphCell>();

                    // The default path adds the looked-up cells to glyphIndexes and then replaces
                    // the list with a fresh lookup, so the result depends only on usedChars.
                    if (!noSubsetTag)
                    {
                        foreach (var item in usedChars)
                        {
                            char c = item.Key;
                            GlyphCell igs = fontSource.LookupCharGlyph(c);

                            if (igs.IsEmpty())
                                continue;

                            glyphIndexes.Add(igs);
                        }

                        glyphIndexes = GetGlyphMappingsFromChars();
                    }
                    else if (!isCidOrdered)
                    {
                        // With noSubsetTag set and isCidOrdered false, widths cover every glyph of
                        // the font rather than only the used ones.
                        glyphIndexes = fontSource.GetAllGlyphs();
                    }
                    else
                    {
                        glyphIndexes = GetGlyphMappingsFromChars();
                    }
                    // Sorting is required, because the grouping below finds runs by comparing each
                    // id with the previous one.
                    glyphIndexes.Sort();

                    int fi = 0; //first
                    int ls = 0; //last
                    bool indexCounter = false;
                    ObjectArray2 array = new ObjectArray2();

                    // Worked example: if the sort puts ids 5, 6, 7 and 10 in that order, the
                    // output is 5 [w5 w6 w7] 10 [w10]. A single glyph gives id [w].
                    if (!noSubsetTag)
                    {
                        for (int i = 0, l = glyphIndexes.Count; i < l; i++)
                        {
                            GlyphCell igs = glyphIndexes[i];

                            if (!indexCounter)
                            {
                                indexCounter = true;
                                fi = igs.GlyphId;
                                ls = igs.GlyphId - 1;
                            }

                            // A gap in ids, or reaching the last cell, flushes the current start
                            // id and its widths. When the list holds one cell, nothing is flushed
                            // here and the final step writes it.
                            if (ls + 1 != igs.GlyphId || i + 1 == l)
                            {
                                if (l > 1)
                                {
                                    widths.Add(new NumericValue(fi));
                                    if (i != 0)
                                        widths.Add(array);
                                    fi = igs.GlyphId;
                                    array = new ObjectArray2();
                                }
                            }

                            array.Add(new NumericValue(igs.Cluster));

                            if (i + 1 == l)
                            {
                                widths.Add(new NumericValue(fi));
                                widths.Add(array);
                            }

                            ls = igs.GlyphId;
                        }

                        return widths;
                    }
                    else
                    {
                        // For conformance levels other than None and Pdf_X1A2001, output stops
                        // once the array reaches 8190 elements, which is 4095 id and width pairs.
                        bool limitCount = PdfDocument2.conformance != PdfConformance.None && PdfDocument2.conformance != PdfConformance.Pdf_X1A2001;

                        for (int i = 0, ct = glyphIndexes.Count; i < ct; i++)
                        {
                            var g = glyphIndexes[i];

                            if (!indexCounter)
                            {
                                indexCounter = true;
                                ls = g.GlyphId - 1;
                            }

                            fi = g.GlyphId;

                            // An entry is written only for a glyph whose id follows the previous
                            // one, or for the last glyph, and only when there are at least two
                            // glyphs. Each entry is that id followed by a one-width array.
                            if (ls + 1 == g.GlyphId || i + 1 == ct)
                            {
                                if (ct > 1)
                                {
                                    array.Add(new NumericValue(g.Cluster));
                                    widths.Add(new NumericValue(fi));
                                    widths.Add(array);
                                    array = new ObjectArray2();

                                    if (limitCount && widths.GetCount() >= 8190)
                                        break;
                                }
                            }

                            ls = g.GlyphId;
                        }

                        return widths;
                    }
                }
            }

            // Also reached when usedChars is null or empty, or when glyphChars exists, so
            // glyph-based widths always come from BuildWidthsFromGlyphs.
            widths = BuildWidthsFromGlyphs();

            return widths;
        }

        /// <summary>
        /// Returns cells in the order the concurrent set enumerates them, which is not sorted;
        /// callers sort the result. Chars without a glyph cell are left out.
        /// </summary>
        internal System.Collections.Generic.List<GlyphCell> GetGlyphMappingsFromChars()
        {
            var a = new System.Collections.Generic.List<GlyphCell>();

            foreach (var item in usedChars)
            {
                char c = item.Key;
                GlyphCell igs = fontSource.LookupCharGlyph(c);

                if (igs.IsEmpty())
                    continue;

                a.Add(igs);
            }

            return a;
        }

        /// <summary>
        /// Writes one id [score] pair for each glyph in ascending id order, after merging used
        /// chars. Only for Pdf_A1B and Pdf_A1A it stops at 8190 elements, which is 4095 glyphs.
        /// </summary>
        private ObjectArray2 BuildWidthsFromGlyphs()
        {
            MergeUsedCharsIntoGlyphs();
            ObjectArray2 a = new ObjectArray2();

            if (glyphChars != null && glyphChars.Count > 0)
            {
                int[] gwe = new int[glyphChars.Count];
                glyphChars.Keys.CopyTo(gwe, 0);
                System.Array.Sort(gwe);

                for (int i = 0; i < gwe.Length; i++)
                {
                    var p = new ObjectArray2();
                    p.Add(new NumericValue(glyphChars[gwe[i]].GetScore()));
                    a.Add(new NumericValue(gwe[i]));
                    a.Add(p);

                    if ((PdfDocument2.conformance == PdfConformance.Pdf_A1B || PdfDocument2.conformance == PdfConformance.Pdf_A1A) && a.GetCount() >= 8190)
                        break;
                }
            }
            return a;
        }

		/// <summary>
		/// Adds the used characters to the glyph map.
		/// </summary>
        private void MergeUsedCharsIntoGlyphs()
		{
            // Does nothing while glyphChars is null, so chars added as text enter the glyph map
            // only after some glyph registration has created it.
            if (glyphChars != null && usedChars != null && usedChars.Count > 0)
			{
                foreach (var item in usedChars)
				{
                    char c = item.Key;
                    var igs = fontSource.LookupCharGlyph(c);

					if (igs.IsEmpty())
						continue;

					// Existing entries are kept, so glyphs from RegisterGlyphs or LoadGlyphEntries
					// take precedence over ones derived from the same chars.
					if (!glyphChars.ContainsKey(igs.GlyphId))
					{
                        Glyph ug = new Glyph(igs.Flags, igs.GlyphId, (float)igs.Cluster);
                        glyphChars[igs.GlyphId] = ug;
					}
				}
			}
		}

        /// <summary>
        /// Converts to lowercase hex and left-pads it with the first 5 - n chars of a resolved
        /// prefix. For 65 ("41"), three prefix chars are used. Values above 0xFFFFF give a negative
        /// length, and Substring throws.
        /// </summary>
        private string ToHexCode(int a)
        {
            string x16 = System.Convert.ToString(a, 16);
            return StringResolver.Decode(-75601229).Substring(0, 5 - x16.Length) + x16 + StringResolver.Decode(-75684059);
        }

        /// <summary>
        /// Combines flag bits from the render state. For example, a fixed-pitch, non-symbolic font
        /// with neither extra flag gives 1 | 32 = 33. The symbolic bit 4 and non-symbolic bit 32
        /// never appear together.
        /// </summary>
        private int ComputeFlags()
        {
            int flags = 0;
            LayoutState gs = fontSource.GetRenderState();

            if (gs.IsVisible)
            {
                flags |= 1; //fixed
            }
            if (gs.HasAnchor)
            {
                flags |= 4; //symbolic
            }
            else
            {
                flags |= 32; //nonsymbolic
            }
            if (gs.HasSecondaryFlag())
            {
                flags |= 64;
            }
            if (gs.HasPrimaryFlag())
            {
                flags |= 262144;
            }

            return flags;
        }

        private System.Drawing.RectangleF GetFontBoundingBox()
        {
            BoundsRect fs = fontSource.GetRenderState().Font;
            // Width and height are absolute differences, so the order of the corners does not
            // matter. For example, alol = -100 and alon = 900 give a width of 1000, with the
            // origin at (alol, aloo).
            int width = System.Math.Abs(fs.alon - fs.alol);
            int height = System.Math.Abs(fs.alom - fs.aloo);

            return new System.Drawing.RectangleF(fs.alol, fs.aloo, width, height);
        }
        #endregion

        #region =================================== EVENTS ======================================

        /// <summary>
        /// Adds the unicode map reference only when some char or glyph is used, so a font that was
        /// never used gets no map entry. Existing keys are not overwritten.
        /// </summary>
        private void OnType0Writing(object sender, ContextEventArgs2 e)
        {
			if (usedChars != null && usedChars.Count > 0 || glyphChars != null && glyphChars.Count > 0)
			{
				if (!type0Dictionary.ContainsKey2(StringResolver.Decode(-75528085)))
                    type0Dictionary[StringResolver.Decode(-75528085)] = new ValueReference(unicodeMapStream);
			}
		}

		private void OnDescriptorWriting(object sender, ContextEventArgs2 e)
		{
			if (usedChars != null && usedChars.Count > 0 || glyphChars != null && glyphChars.Count > 0)
			{
				// The glyph-set reference is added only when chars or glyphs are used, the
				// descriptor lacks the key, and the conformance is not one of the listed A-2 and
				// A-3 levels.
				if (!descriptorDictionary.ContainsKey2(StringResolver.Decode(-75601329)) && 
                    PdfDocument2.conformance != PdfConformance.Pdf_A3B && 
                    PdfDocument2.conformance != PdfConformance.Pdf_A3A && 
                    PdfDocument2.conformance != PdfConformance.Pdf_A3U && 
                    PdfDocument2.conformance != PdfConformance.Pdf_A2B && 
                    PdfDocument2.conformance != PdfConformance.Pdf_A2A && 
                    PdfDocument2.conformance != PdfConformance.Pdf_A2U)
				{
                    descriptorDictionary[StringResolver.Decode(-75601329)] = new ValueReference(cidSetStream);
				}
			}
		}

        /// <summary>
        /// The writer's flushing state is captured before WriteFontData runs, because it decides
        /// whether the second subsetting pass runs.
        /// </summary>
        private void OnFontDataWriting(object sender, ContextEventArgs2 e)
        {
            if (e.Context() != null && e.Context() is BufferedWriter2)
                this.containsSubstitutionChars = ((BufferedWriter2)e.Context()).isFlushing;

			WriteFontData();
		}

		/// <summary>
		/// The map is rebuilt from the used chars and glyphs as they stand when the stream is
		/// written.
		/// </summary>
		private void OnUnicodeMapWriting(object sender, ContextEventArgs2 e)
		{
            WriteUnicodeMap();
		}

        private void OnCidSetWriting(object sender, ContextEventArgs2 e)
        {
            aosu();
        }

        /// <summary>
        /// Widths are computed only when chars or glyphs are used. A null result leaves any
        /// existing widths entry unchanged.
        /// </summary>
        private void OnCidFontWriting(object sender, ContextEventArgs2 e)
        {
            if (usedChars != null && usedChars.Count > 0 || glyphChars != null && glyphChars.Count > 0)
			{
				ObjectArray2 widths = BuildWidthsArray();

				if (widths != null)
                    cidFontDictionary[StringResolver.Decode(-75685414)] = widths;
			}
        }

        #endregion

		#region ============================= CID SET ================================

        /// <summary>
        /// Builds a bit set with one bit per used glyph id, using the caller's eight masks for bit
        /// positions within a byte. The bytes are appended to cidSetStream, which must exist.
        /// </summary>
        private void WriteCidSet(byte[] bitMasks)
        {
            MergeUsedCharsIntoGlyphs();

            if (glyphChars != null)
            {
                if (glyphChars.Count > 0)
                {
                    byte[] bn = null;
                    int[] keys = new int[glyphChars.Count];
                    glyphChars.Keys.CopyTo(keys, 0);
                    System.Array.Sort(keys);

                    // The array is sized by the largest id. For ids 3 and 10 it is 10 / 8 + 1 = 2
                    // bytes long.
                    bn = new byte[keys[keys.Length - 1] / 8 + 1];

                    for (int i = 0; i < keys.Length; i++)
                    {
                        int a1 = keys[i];
                        // Id 3 sets bitMasks[3] in byte 0, and id 10 sets bitMasks[2] in byte 1.
                        // OR-ing keeps bits already set by other ids in the same byte.
                        bn[a1 / 8] |= bitMasks[a1 % 8];
                    }

                    cidSetStream.AppendBytes(bn);
                }
            }
        }
		#endregion
		#endregion
	}
