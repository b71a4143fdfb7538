/*
 * Reads a document package held in a zip archive, loaded either from a file path or from a stream.
 * HasDocument must run first: it deserializes the document root, then each page document the root
 * references, then every page content each page lists. That fills the lists returned by
 * GetDocument, GetPages and GetContents. Entries are found by exact name, or else by a
 * case-insensitive substring search over non-empty entries. An entry with a particular extension
 * is treated as the first piece of a split entry, and its pieces are joined as text before
 * deserializing.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Serialization;


internal sealed class PackageReader3 : IDisposable
{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ZipArchive archive;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private DocumentRoot document;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private List<PageDocument> pages;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private List<IDocument> contents;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private Dictionary<string, PdfFont2> resources;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private Regex documentPattern = new Regex(StringResolver.Decode(-76001666));

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int selectedIndex = -1;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool hasNestedPages;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal int currentIndex;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		internal List<string> entryNames = new List<string>();

		public PackageReader3(string path)
		{
			if (!File.Exists(path))
			{
				throw new FileNotFoundException(StringResolver.Decode(-75759035));
			}
			archive = new ZipArchive();
			archive.LoadFromFile(path);
		}

		public PackageReader3(Stream stream)
		{
			if (!stream.CanRead && !stream.CanSeek)
			{
				throw new ArgumentException(StringResolver.Decode(-76001782));
			}
			archive = new ZipArchive();
			archive.LoadFromStream(stream, true);
		}

		public DocumentRoot GetDocument()
		{
			return document;
		}

		/// <summary>
		/// Throws until HasDocument has succeeded, because only LoadPages fills pages. ToArray
		/// hands back a new array, so callers cannot reorder the internal list.
		/// </summary>
		public PageDocument[] GetPages()
		{
			if (pages != null)
			{
				return pages.ToArray();
			}
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-76001735));
		}

		public IDocument[] GetContents()
		{
			if (contents != null)
			{
				return contents.ToArray();
			}
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-76001342));
		}

		/// <summary>
		/// Created lazily, so the result is never null, but nothing in this class adds to it.
		/// </summary>
		public Dictionary<string, PdfFont2> GetResources()
		{
			if (resources == null)
			{
				resources = new Dictionary<string, PdfFont2>();
			}
			return resources;
		}

		/// <summary>
		/// Each call reloads everything from the archive and replaces the document, page and
		/// content lists.
		/// </summary>
		public bool HasDocument()
		{
			return LoadDocument();
		}

		private bool LoadDocument()
		{
			document = (DocumentRoot)DeserializeEntry(documentPattern, typeof(DocumentRoot));
			if (document != null)
			{
				LoadPages();
				return true;
			}
			// A null root, which comes from an entry containing the rejected marker text, leaves
			// pages and contents untouched.
			return false;
		}

		private void LoadPages()
		{
			pages = new List<PageDocument>();
			foreach (DocumentReferenceItem item in document.DocumentReference)
			{
				pages.Add((PageDocument)DeserializeEntry(TrimPath(item.Source), typeof(PageDocument)));
			}
			LoadContents();
		}

		public Stream OpenStream(string name)
		{
			return GetEntryStream(name);
		}

		private void LoadContents()
		{
			PageContent[] array = default(PageContent[]);
			// Contents are flattened across all pages in page order, so indexes in GetContents run
			// on without restarting for each page.
			contents = new List<IDocument>();
			foreach (PageDocument item in pages)
			{
				PageContent[] pageContent = item.PageContent;
				array = pageContent;
				for (int i = 0; i < array.Length; i++)
				{
					PageContent val = array[i];
					contents.Add((IDocument)DeserializeEntry(TrimPath(val.Source), typeof(IDocument)));
				}
			}
		}

		/// <summary>
		/// Only LoadDocument calls this, with documentPattern. So an exact entry named after the
		/// type plus a fixed suffix is always tried first, and the first regex match is used only
		/// when that lookup returns -1.
		/// </summary>
		private object DeserializeEntry(Regex pattern, Type type)
		{
			int index = 0;
			if (pattern.ToString() == StringResolver.Decode(-76001666))
			{
				index = archive.IndexOfEntry(type.Name + StringResolver.Decode(-76001325));
			}
			if (index == -1)
			{
				index = archive.FindIndexMatching(pattern);
			}
			object result = null;
			if (index == -1)
			{
				throw new ArgumentException(StringResolver.Decode(-76001300) + pattern.ToString());
			}
			using (ArchiveEntry entry = archive.ToEntryArray()[index])
			{
				// An entry with this extension starts a split entry. The regex gets a fixed suffix
				// appended, and every non-empty entry matching it is read in archive order and
				// appended to one string.
				if (Path.GetExtension(entry.GetName()) == StringResolver.Decode(-76001397))
				{
					Regex regex = new Regex(pattern.ToString() + StringResolver.Decode(-75671065));
					Regex regex2 = regex;
					index = archive.FindIndexMatching(regex2);
					if (index == -1)
					{
						throw new ArgumentException(StringResolver.Decode(-76001300) + pattern.ToString());
					}
					string text = string.Empty;
					while (index != -1)
					{
						using (ArchiveEntry entry2 = archive.ToEntryArray()[index])
						{
							entry2.GetStream().Position = 0L;
							StreamReader streamReader = new StreamReader(entry2.GetStream());
							string text2 = streamReader.ReadToEnd();
							text += ((!string.IsNullOrEmpty(text2)) ? text2 : string.Empty);
							streamReader.Dispose();
							// After each piece, everything past the last '>' is cut, so
							// '<a>x</a>\0\0' keeps '<a>x</a>'. With no '>' at all, end is 0 and
							// the text gathered so far is emptied.
							int end = text.LastIndexOf('>') + 1;
							if (end < text.Length)
							{
								text = text.Substring(0, end);
							}
						}
						index = FindMatchingEntry(regex2, index + 1);
					}
					// The joined text is encoded as UTF-8 here, as in the string overload below.
					MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes(text));
					XmlSerializer xmlSerializer = new XmlSerializer(type);
					result = xmlSerializer.Deserialize(stream);
				}
				else
				{
					// The entry is read once into a byte copy to search for the marker. The
					// position is then reset so textReader can deserialize from the start.
					entry.GetStream().Position = 0L;
					using (TextReader textReader = new StreamReader(entry.GetStream()))
					{
						byte[] array = new byte[entry.GetStream().Length];
						entry.GetStream().Read(array, 0, (int)entry.GetStream().Length);
						entry.GetStream().Position = 0L;
						MemoryStream memoryStream = new MemoryStream(array)
						{
							Position = 0L
						};
						StreamReader streamReader2 = new StreamReader(memoryStream);
						string text3 = streamReader2.ReadToEnd();
						streamReader2.Dispose();
						memoryStream.Dispose();
						// An entry whose text contains this marker is not deserialized and yields
						// null.
						if (!text3.Contains(StringResolver.Decode(-76001404)))
						{
							XmlSerializer xmlSerializer2 = new XmlSerializer(type);
							result = xmlSerializer2.Deserialize(textReader);
						}
						else
						{
							result = null;
						}
					}
				}
			}
			return result;
		}

		private object DeserializeEntry(string name, Type type)
		{
			int index = FindEntryIndex(name);
			// Scans the entries after this one; if any also contains the marker, nested-page
			// handling switches on for this load and all later ones.
			if (name.Contains(StringResolver.Decode(-76001357)))
			{
				for (int i = FindEntryIndex(name) + 1; i < archive.ToEntryArray().Length; i++)
				{
					if (archive.ToEntryArray()[i].GetName() != null && archive.ToEntryArray()[i].GetName().Contains(StringResolver.Decode(-76001357)))
					{
						hasNestedPages = true;
						break;
					}
				}
			}
			object obj = null;
			if (index == -1)
			{
				throw new ArgumentException(StringResolver.Decode(-76001300) + name);
			}
			ArchiveEntry val = archive.ToEntryArray()[index];
			// Split entry: the following pieces come from FindNextEntry with the same name,
			// starting just past the previous piece. The joined text is encoded as UTF-8.
			if (Path.GetExtension(val.GetName()) == StringResolver.Decode(-76001397))
			{
				string text = string.Empty;
				while (index != -1)
				{
					using (ArchiveEntry val2 = archive[index])
					{
						val2.GetStream().Position = 0L;
						StreamReader streamReader = new StreamReader(val2.GetStream());
						text += streamReader.ReadToEnd();
						streamReader.Dispose();
						int end = text.LastIndexOf('>') + 1;
						if (end < text.Length)
						{
							text = text.Substring(0, end);
						}
						index = FindNextEntry(name, index + 1);
					}
				}
				MemoryStream memoryStream = new MemoryStream(Encoding.UTF8.GetBytes(text));
				XmlSerializer xmlSerializer = new XmlSerializer(type);
				obj = xmlSerializer.Deserialize(memoryStream);
				return obj;
			}
			val.GetStream().Position = 0L;
			StreamReader streamReader2 = new StreamReader(val.GetStream());
			XmlSerializer xmlSerializer2 = new XmlSerializer(type);
			obj = xmlSerializer2.Deserialize(streamReader2);
			// Each content source of a nested page gets the page name prefixed, with a fixed
			// substring removed from it, so the sources LoadContents looks up include that part.
			if (obj is PageDocument && hasNestedPages)
			{
				PageDocument val3 = obj as PageDocument;
				for (int j = 0; j < val3.PageContent.Length; j++)
				{
					val3.PageContent[j].Source = name.Replace(StringResolver.Decode(-76001459), string.Empty) + val3.PageContent[j].Source;
				}
			}
			return obj;
		}

		/// <summary>
		/// Returns whatever GetStream gives without moving its position, and throws
		/// ArgumentException when no entry is found.
		/// </summary>
		private Stream GetEntryStream(string name)
		{
			int index = FindEntryIndex(name);
			if (index == -1)
			{
				throw new ArgumentException(StringResolver.Decode(-76001300) + name);
			}
			return archive.ToEntryArray()[index].GetStream();
		}

		/// <summary>
		/// Strips leading slashes and dots, so '../Pages/1.fpage' becomes 'Pages/1.fpage'.
		/// </summary>
		private string TrimPath(string path)
		{
			return path.TrimStart(new char[2]
			{
			'/',
			'.'
			});
		}

		public int FindEntryIndex(string name)
		{
			return FindNextEntry(name, 0);
		}

		/// <summary>
		/// An exact name match wins regardless of start. Otherwise the trimmed name is searched
		/// case-insensitively as a substring of entry names from start onward, skipping entries of
		/// zero uncompressed size, so 'Pages/1.fpage' matches 'Documents/1/Pages/1.fpage'. A null
		/// or empty name gives -1.
		/// </summary>
		internal int FindNextEntry(string name, int start)
		{
			if (string.IsNullOrEmpty(name))
			{
				return -1;
			}
			int index = archive.IndexOfEntry(name);
			if (index == -1)
			{
				name = TrimPath(name);
				for (int i = start; i < archive.ToEntryArray().Length; i++)
				{
					if (archive.ToEntryArray()[i].GetName() != null && archive.ToEntryArray()[i].GetName().IndexOf(name, StringComparison.OrdinalIgnoreCase) >= 0 && archive.ToEntryArray()[i].UncompressedSize() > 0)
					{
						index = i;
						break;
					}
				}
			}
			return index;
		}

		/// <summary>
		/// Same scan as FindNextEntry, but by regex and with no exact-name shortcut; it finds the
		/// next non-empty piece of a split entry.
		/// </summary>
		internal int FindMatchingEntry(Regex pattern, int start)
		{
			if (pattern == null)
			{
				return -1;
			}
			for (int i = start; i < archive.ToEntryArray().Length; i++)
			{
				if (pattern.IsMatch(archive.ToEntryArray()[i].GetName()) && archive.ToEntryArray()[i].UncompressedSize() > 0)
				{
					return i;
				}
			}
			return -1;
		}

		public Stream OpenEntry(string name)
		{
			MemoryStream memoryStream = new MemoryStream();
			int index = FindEntryIndex(name);
			// When the last dot-separated part of the name equals a fixed extension, the entry is
			// a masked font. The file name between the last '/' and the last '.' must parse as a
			// Guid, which is reformatted into the hex key.
			if (name.Split(new char[1]
			{
			'.'
			})[name.Split(new char[1]
			{
			'.'
			}).Length - 1].ToLower() == StringResolver.Decode(-76001430))
			{
				int nameStart = name.LastIndexOf('/') + 1;
				int nameLength = name.LastIndexOf('.') - nameStart;
				string text = name.Substring(nameStart, nameLength);
				text = new Guid(text).ToString(StringResolver.Decode(-75685673));
				Stream stream = archive.ToEntryArray()[index].GetStream();
				stream.Position = 0L;
				DeobfuscateFont(stream, memoryStream, text);
				// The returned stream is left at its end after writing, so callers must rewind it
				// before reading.
				return memoryStream;
			}
			Stream stream2 = archive.ToEntryArray()[index].GetStream();
			stream2.Position = 0L;
			int length = (int)stream2.Length;
			byte[] buffer = new byte[length];
			stream2.Read(buffer, 0, length);
			// Other entries are copied whole into a new stream positioned at 0.
			return new MemoryStream(buffer);
		}

		/// <summary>
		/// Unmasks the font as OpenEntry does, then calls GetRenderState afresh before each flag
		/// test. A primary flag followed by a secondary flag gives Bold|Italic; otherwise a primary
		/// flag gives Bold, a secondary flag gives Italic, and anything else gives Regular.
		/// </summary>
		public FontStyle GetFontStyle(string name)
		{
			FontStyle result = FontStyle.Regular;
			MemoryStream memoryStream = new MemoryStream();
			int index = FindEntryIndex(name);
			int nameStart = name.LastIndexOf('/') + 1;
			int nameLength = name.LastIndexOf('.') - nameStart;
			string text = name.Substring(nameStart, nameLength);
			text = new Guid(text).ToString(StringResolver.Decode(-75685673));
			Stream stream = archive.ToEntryArray()[index].GetStream();
			stream.Position = 0L;
			DeobfuscateFont(stream, memoryStream, text);
			using (BinaryReader binaryReader = new BinaryReader(memoryStream))
			{
				FontSubsetter2 subsetter = new FontSubsetter2(binaryReader);
				LayoutState state = subsetter.GetRenderState();
				if (state.HasPrimaryFlag())
				{
					state = subsetter.GetRenderState();
					if (state.HasSecondaryFlag())
					{
						return FontStyle.Bold | FontStyle.Italic;
					}
				}
				state = subsetter.GetRenderState();
				if (state.HasPrimaryFlag())
				{
					return FontStyle.Bold;
				}
				state = subsetter.GetRenderState();
				if (state.HasSecondaryFlag())
				{
					return FontStyle.Italic;
				}
				return result;
			}
		}

		/// <summary>
		/// Parses the key's first 32 characters as 16 hex bytes. Each of the first 32 source bytes
		/// is XORed with key byte 15 - j % 16, so j=0 uses key byte 15 and j=17 uses key byte 14.
		/// The rest is copied unchanged in 4096-byte blocks, and callers rewind source first.
		/// </summary>
		private void DeobfuscateFont(Stream source, Stream target, string key)
		{
			byte[] array = new byte[16];
			for (int i = 0; i < array.Length; i++)
			{
				array[i] = Convert.ToByte(key.Substring(i * 2, 2), 16);
			}
			byte[] array2 = new byte[32];
			source.Read(array2, 0, 32);
			for (int j = 0; j < 32; j++)
			{
				int keyIndex = array.Length - j % array.Length - 1;
				array2[j] = (byte)(array2[j] ^ array[keyIndex]);
			}
			target.Write(array2, 0, 32);
			array2 = new byte[4096];
			int count;
			while ((count = source.Read(array2, 0, 4096)) > 0)
			{
				target.Write(array2, 0, count);
			}
		}

		/// <summary>
		/// Appends the next pieces of a split entry onto the first piece's stream. Each pass checks
		/// whether the last (terminator length + 2) bytes contain a fixed terminator text; if not,
		/// it writes the whole next entry from FindNextEntry onto the end. The stream is rewound
		/// before it is returned.
		/// </summary>
		public Stream ReadConcatenated(string name)
		{
			int index = FindEntryIndex(name);
			if (index == -1)
			{
				throw new Exception(StringResolver.Decode(-76001434));
			}
			Stream stream = archive.ToEntryArray()[index].GetStream();
			string text = StringResolver.Decode(-76001510);
			byte[] array;
			while (true)
			{
				array = new byte[text.Length + 2];
				stream.Position = stream.Length - array.Length;
				stream.Read(array, 0, array.Length);
				if (Encoding.Default.GetString(array).Contains(text))
				{
					break;
				}
				index = FindNextEntry(name, index + 1);
				Stream stream2 = archive.ToEntryArray()[index].GetStream();
				array = new byte[stream2.Length];
				stream2.Read(array, 0, (int)stream2.Length);
				stream.Position = stream.Length;
				stream.Write(array, 0, array.Length);
			}
			stream.Position = 0L;
			return stream;
		}

		/// <summary>
		/// Clears the loaded lists but leaves the resources dictionary as it is.
		/// </summary>
		public void Dispose()
		{
			archive.Dispose();
			document = null;
			if (pages != null)
			{
				pages.Clear();
			}
			if (contents != null)
			{
				contents.Clear();
			}
		}
	}
