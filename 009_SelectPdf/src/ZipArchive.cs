/*
 * Keeps a ZIP archive in memory as a list of entries plus a case-insensitive name index. Saving
 * writes each entry's data, then the central directory headers, then the end record. Loading finds
 * the end record, reads the central directory headers and then prepares each entry. The list and
 * the dictionary must change together: adds, removes and loads update both, and the list order is
 * the order entries are written on save. The file also holds a caption whose bounds are converted
 * to points on construction, a resolver that picks a reference name by the type of the current
 * target, a view list kept in step with a parallel list of ValueReference wrappers, and a small
 * code-to-encoding map.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.RegularExpressions;

/// <summary>
/// Stores a set of entries in a single ZIP archive.
/// </summary>
internal sealed class ZipArchive : IDisposable
{
	#region Fields

	/// <summary>
	/// Signature of the end of central directory record.
	/// </summary>
	private const int EndOfCentralDirectorySignature = 0x06054B50;

	/// <summary>
	/// Signature of a central directory file header.
	/// </summary>
	private const int CentralDirectorySignature = 0x02014B50;

	/// <summary>
	/// Number of bytes searched from the end of the stream for the end of central directory record.
	/// </summary>
	private const int MaxEndOfCentralDirectorySearch = 65557;

	/// <summary>
	/// Transforms entry paths before they are stored. Defaulting to null.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private IPathTransformer _pathMapper;

	/// <summary>
	/// Signals whether the entries are written through a transform stream instead of a deflate stream.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool _isEncrypted;

	/// <summary>
	/// Comment of the archive.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string _comment;

	/// <summary>
	/// Settings that belong to the comment.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private CipherSettings _commentEncoding;

	/// <summary>
	/// Wraps an output stream into a compressing stream.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public StreamFilter Filter;

	/// <summary>
	/// List containing all entries of the zip file
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private List<ArchiveEntry> _entries = new List<ArchiveEntry>();

	/// <summary>
	/// Entries of the zip file by their name.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Dictionary<string, ArchiveEntry> _entriesDict =
		new Dictionary<string, ArchiveEntry>(StringComparer.OrdinalIgnoreCase);

	/// <summary>
	/// Signals whether the entry data is loaded when the archive is read.
	/// Defaults to <c>true</c>.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool _loadEntryData = true;

	/// <summary>
	/// Compression level given to new entries.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private CompressionLevel3 _compressionLevel = CompressionLevel3.Best;

	#endregion // Fields

	#region Constructor

	/// <summary>
	/// Standard constructor
	/// </summary>
	public ZipArchive()
	{
		// Binding to this instance's method means the choice between TransformStream and
		// DeflateStream is made from _isEncrypted each time Filter is invoked, not once here, so
		// SetIsEncrypted takes effect for later writes.
		Filter = new StreamFilter(CreateCompressionStream);
	}

	#endregion // Constructor

	#region Properties

	/// <summary>
	/// Gets the entry with the specified zero-based index.
	/// </summary>
	/// <param name="index">Zero-based entry index</param>
	/// <returns>Archive entry</returns>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public ArchiveEntry this[int index]
	{
		get
		{
			// Valid indexes run from 0 to Count - 1; an empty archive rejects every index.
			if (index < 0 || index >= this._entries.Count) throw new ArgumentOutOfRangeException(StringResolver.Decode(-75758000));
			return this._entries[index];
		}
	}

	/// <summary>
	/// Returns entry stored in the container under the specified path
	/// </summary>
	/// <param name="path">Archive entry path</param>
	/// <returns>Archive entry</returns>
	public ArchiveEntry GetEntry(string path)
	{
		ArchiveEntry e;
		// The dictionary compares with OrdinalIgnoreCase, so "Docs/A.xml" finds an entry stored as
		// "docs/a.xml"; a missing name leaves e at null, which is returned instead of throwing.
		this._entriesDict.TryGetValue(path, out e);
		return e;
	}


	/// <summary>
	/// Returns number of entries stored in the container.
	/// </summary>
	public int GetEntryCount()
	{
		// Returns 0 rather than throwing when the list reference is null.
		if (_entries == null) return 0;
		return _entries.Count;
	}


	/// <summary>
	/// Returns all entries in the container
	/// </summary>
	/// <returns>Entries array</returns>
	public ArchiveEntry[] ToEntryArray()
	{
		// Returns a new array, so adding or removing entries afterwards does not change an array
		// already handed out.
		if (_entries != null) return _entries.ToArray();
		throw new ArgumentOutOfRangeException(StringResolver.Decode(-75757969));
	}


	/// <summary>
	/// Gets the transformer applied to entry paths
	/// </summary>
	public IPathTransformer GetPathMapper()
	{
		return _pathMapper;
	}


	/// <summary>
	/// Sets the transformer applied to entry paths
	/// </summary>
	public void SetPathMapper(IPathTransformer pathMapper)
	{
		// Only paths added after this call are mapped; entries already in the archive keep their
		// names.
		_pathMapper = pathMapper;
	}


	/// <summary>
	/// Gets the current default <see cref="CompressionLevel3"/> setting
	/// </summary>
	public CompressionLevel3 GetCompressionLevel()
	{
		return _compressionLevel;
	}


	/// <summary>
	/// Sets the current default <see cref="CompressionLevel3"/> setting
	/// </summary>
	public void SetCompressionLevel(CompressionLevel3 compressionLevel)
	{
		// Only entries created afterwards by AddEntry pick up this level, because AddEntry copies
		// it into each new entry.
		_compressionLevel = compressionLevel;
	}


	/// <summary>
	/// Gets whether the entry data is loaded when the archive is read.
	/// </summary>
	public bool GetLoadEntryData()
	{
		return _loadEntryData;
	}


	/// <summary>
	/// Sets whether the entry data is loaded when the archive is read.
	/// </summary>
	public void SetLoadEntryData(bool loadEntryData)
	{
		// Read by LoadEntries, which passes it to every entry's PrepareForRead, so it must be set
		// before LoadFromFile or LoadFromStream is called.
		_loadEntryData = loadEntryData;
	}


	/// <summary>
	/// Gets whether entries are written through a transform stream.
	/// </summary>
	public bool GetIsEncrypted()
	{
		return _isEncrypted;
	}


	/// <summary>
	/// Sets whether entries are written through a transform stream.
	/// </summary>
	public void SetIsEncrypted(bool isEncrypted)
	{
		// Changes the stream CreateCompressionStream returns for entries written after this call.
		_isEncrypted = isEncrypted;
	}


	/// <summary>
	/// Gets the settings that belong to the comment.
	/// </summary>
	public CipherSettings GetCommentEncoding()
	{
		return _commentEncoding;
	}


	/// <summary>
	/// Sets the settings that belong to the comment.
	/// </summary>
	internal void SetCommentEncoding(CipherSettings commentEncoding)
	{
		// Assigns without the None check that SetCommentWithEncoding applies.
		_commentEncoding = commentEncoding;
	}


	/// <summary>
	/// Gets the Comment for the Zip archive.
	/// </summary>
	internal string GetComment()
	{
		return this._comment;
	}


	/// <summary>
	/// Sets the Comment for the Zip archive.
	/// </summary>
	internal void SetComment(string comment)
	{
		// Sets only the text and leaves the comment settings unchanged; WriteEndOfCentralDirectory
		// always writes a zero comment length, so this text is not part of the saved record.
		_comment = comment;
	}

	#endregion // Properties

	#region Stream helpers

	/// <summary>
	/// Searches the stream backwards from its end for the given signature.
	/// </summary>
	/// <param name="stream">Seekable, readable stream</param>
	/// <param name="signature">Signature to look for</param>
	/// <param name="maxSearchLength">Number of bytes from the end of the stream to search</param>
	/// <returns>Position of the signature or <c>-1</c> if it was not found</returns>
	[CLSCompliant(false)]
	public static long FindEndOfCentralDirectory(Stream stream, uint signature, int maxSearchLength)
	{
		// Checked first, before the stream's CanSeek and CanRead are read.
		if (stream == null)
			throw new ArgumentNullException(StringResolver.Decode(-75757957));

		// The backward scan sets Position for every byte it reads, so both seeking and reading are
		// required up front.
		if (!stream.CanSeek || !stream.CanRead)
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75757962));

		long length = stream.Length;
		// A stream shorter than the 4-byte signature cannot contain it, so the search reports not
		// found without reading.
		if (length < 4L)
			return -1L;

		// The scan never goes below this bound; for a 100-byte stream and a 65557-byte limit,
		// lowerBound is Math.Max(0, 100 - 65557) = 0, so the whole stream is covered.
		long lowerBound = Math.Max(0L, length - maxSearchLength);
		// The first window starts 5 bytes before the end; for a 100-byte stream that is position
		// 95, covering bytes 95 to 98.
		long position = length - 1L - 4L;

		// Read the last candidate, then move backwards one byte at a time
		byte[] buffer = new byte[4];
		stream.Position = position;
		// The return value of Read is not checked, so the first window assumes all four bytes
		// arrive.
		stream.Read(buffer, 0, 4);
		uint candidate = BitConverter.ToUInt32(buffer, 0);

		bool found = candidate == signature;
		// When the signature already matches at the starting window, the loop body never runs and
		// that position is returned.
		while (!found && position > lowerBound)
		{
			position--;
			stream.Position = position;
			// Rolling window: moving back one byte turns bytes b0 b1 b2 b3 into b' b0 b1 b2, and
			// on a little-endian host the new value equals (old << 8) + b', because the shift
			// drops b3 and b' becomes the low byte. For example, old 0x4B50xxxx with b' = 0x0A
			// gives 0x50xxxx0A.
			candidate = (candidate << 8) + (uint)stream.ReadByte();
			found = candidate == signature;
		}

		// Returns the offset of the signature's first byte, or -1 when no window down to
		// lowerBound matched.
		return found ? position : -1L;
	}


	/// <summary>
	/// Reads a little endian 32 bit integer from the stream.
	/// </summary>
	public static int ReadInt32(Stream stream)
	{
		byte[] buffer = new byte[4];
		// A short read throws instead of returning a partial value, so a stream that ends inside a
		// header stops the load with BadArchiveException.
		if (stream.Read(buffer, 0, 4) != 4)
			throw new BadArchiveException(StringResolver.Decode(-75758022));
		// BitConverter follows the host byte order, so this yields the little-endian ZIP value on
		// little-endian machines.
		return BitConverter.ToInt32(buffer, 0);
	}


	/// <summary>
	/// Reads a little endian 16 bit integer from the stream.
	/// </summary>
	public static short ReadInt16(Stream stream)
	{
		byte[] buffer = new byte[2];
		// Same short-read rule as ReadInt32: fewer than 2 bytes throws BadArchiveException.
		if (stream.Read(buffer, 0, 2) != 2)
			throw new BadArchiveException(StringResolver.Decode(-75758022));
		return BitConverter.ToInt16(buffer, 0);
	}


	/// <summary>
	/// Reads a little endian unsigned 16 bit integer from the stream.
	/// </summary>
	public static ushort ReadUInt16(Stream stream)
	{
		byte[] buffer = new byte[2];
		// Same short-read rule as ReadInt32: fewer than 2 bytes throws BadArchiveException.
		if (stream.Read(buffer, 0, 2) != 2)
			throw new BadArchiveException(StringResolver.Decode(-75758022));
		return BitConverter.ToUInt16(buffer, 0);
	}


	/// <summary>
	/// Reads a little endian unsigned 32 bit integer from the stream.
	/// </summary>
	internal static uint ReadUInt32(Stream stream)
	{
		byte[] buffer = new byte[4];
		// Same short-read rule as ReadInt32: fewer than 4 bytes throws BadArchiveException.
		if (stream.Read(buffer, 0, 4) != 4)
			throw new BadArchiveException(StringResolver.Decode(-75758022));
		return BitConverter.ToUInt32(buffer, 0);
	}


	/// <summary>
	/// Wraps the output stream into the compressing stream used for the entries.
	/// </summary>
	/// <param name="output">Output stream to be wrapped</param>
	/// <returns>Wrapping stream</returns>
	private Stream CreateCompressionStream(Stream output)
	{
		// The transform path always uses CompressionLevel3.Best, whatever level the archive or the
		// entry has.
		if (_isEncrypted)
			return new TransformStream(CompressionLevel3.Best, output);

		// leaveOpen is true, so disposing the deflate stream flushes it but leaves the archive
		// output open for the next entry and the central directory.
		return new System.IO.Compression.DeflateStream(output, System.IO.Compression.CompressionMode.Compress, true);
	}

	#endregion // Stream helpers

	#region Add/Remove/Replace/Extract files

	/// <summary>
	/// Adds a directory entry to the archive. The entry name is passed through the path mapper if one is set.
	/// </summary>
	/// <param name="filePath">Path of the directory.</param>
	/// <returns>The newly created archive entry.</returns>
	public ArchiveEntry AddDirectory(string filePath)
	{
		// A null or empty path is rejected before any file system call.
		if (filePath == null || filePath.Length == 0)
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75757688));

		var fi = new DirectoryInfo(filePath);
		// Attributes are read from the path as given, before the path mapper rewrites it, so the
		// disk lookup uses the real location.
		var attributes = fi.Attributes;
		
		if (!Directory.Exists(filePath))
		{
			// When the path does not name an existing directory, the stored attributes are reduced
			// to Directory alone.
			attributes = FileAttributes.Directory;
		}

		if (_pathMapper != null)
		{
			filePath = _pathMapper.TransformPath(filePath);
		}

		// The entry gets no stream and no ownership; AddEntry still normalizes separators and
		// rejects duplicates.
		return AddEntry(filePath, null, false, attributes);
	}


	/// <summary>
	/// Adds a file to the archive under its file name. The stream of the file is owned by the archive.
	/// </summary>
	/// <param name="filePath">File path</param>
	/// <returns>An newly created archive <see cref="ArchiveEntry"/></returns>
	public ArchiveEntry AddFile(string filePath)
	{
		// The file is opened first, so a missing or locked file throws before any entry is
		// created.
		Stream stream = new FileStream(filePath, FileMode.Open, FileAccess.Read);

		var fi = new FileInfo(filePath);
		_ = fi.Attributes;

		if (_pathMapper != null)
		{
			filePath = _pathMapper.TransformPath(filePath);
		}

		// Only the last path segment is kept after mapping, so "a/x.txt" and "b/x.txt" map to the
		// same name "x.txt" and the second add throws as a duplicate.
		filePath = Path.GetFileName(filePath);

		// Ownership is passed as true, so closing the FileStream becomes the entry's job.
		try
		{
			return AddEntryFromFile(filePath, stream, true, fi);
		}
		catch
		{
			stream.Close();
			throw;
		}
	}


	/// <summary>
	/// Adds a data stream to the archive file with the specified entry name.
	/// </summary>
	/// <param name="entryName">The name, under which the stream should be stored in the archive.</param>
	/// <param name="stream">Stream of the new entry</param>
	/// <param name="hasOwnership">Signals whether to take ownership of the stream</param>
	/// <param name="attributes">File attributes to be stored in the archive.</param>
	/// <returns>An newly created archive <see cref="ArchiveEntry"/></returns>
	public ArchiveEntry AddEntry(string entryName, Stream stream, bool hasOwnership, FileAttributes attributes)
	{
		// Backslashes become forward slashes before the duplicate check, so "a\b.txt" and
		// "a/b.txt" count as the same name.
		entryName = entryName.Replace('\\', '/');

		// IndexOf and LastIndexOf differ only when the name has two or more colons. "c:/x" passes
		// with one colon and "x" passes with none, since both calls return -1, but "a:b:c" is
		// rejected.
		if (entryName.IndexOf(':') != entryName.LastIndexOf(':'))
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75757689), StringResolver.Decode(-75757641));

		// The check is case-insensitive, following the dictionary comparer, so adding "A.txt"
		// after "a.txt" throws.
		if (_entriesDict.ContainsKey(entryName))
			throw new ArgumentOutOfRangeException(string.Concat(StringResolver.Decode(-75757754), entryName,
																StringResolver.Decode(-75757742)));

		var entry = new ArchiveEntry(this, entryName, stream, hasOwnership, attributes);
		// The archive's default level is copied into the entry once, at creation.
		entry.SetCompressionLevel(_compressionLevel);
		return AddExistingEntry(entry);
	}


	/// <summary>
	/// Adds a stream as an <c>ArchiveEntry</c> to the archive with the specified entry name and takes over
	/// the attributes and the last write time of the given file.
	/// </summary>
	/// <param name="entryName">The name under which to store the file in the archive</param>
	/// <param name="stream">The stream of the file, to be stored in the archive.</param>
	/// <param name="hasOwnership">Signals whether to take ownership (i.e. whether to close after use).</param>
	/// <param name="fi"><see cref="System.IO.FileInfo"/> of the file, whose attributes to take over</param>
	/// <returns>An newly created archive <see cref="ArchiveEntry"/></returns>
	internal ArchiveEntry AddEntryFromFile(string entryName, Stream stream, bool hasOwnership, FileInfo fi)
	{
		// Attributes come from the FileInfo, and the entry's last-modified time is set afterwards
		// from LastWriteTime, replacing whatever the new entry had.
		var newEntry = AddEntry(entryName, stream, hasOwnership, fi.Attributes);
		newEntry.SetLastModified(fi.LastWriteTime);
		return newEntry;
	}


	/// <summary>
	/// Add an <see cref="ArchiveEntry"/> to the archive
	/// </summary>
	/// <param name="entry">The entry to be added to the archive.</param>
	/// <returns>Same <see cref="ArchiveEntry"/> instance for caller convenience</returns>
	public ArchiveEntry AddExistingEntry(ArchiveEntry entry)
	{
		if (entry == null) throw new ArgumentNullException(StringResolver.Decode(-75757705));

		// The entry goes into the list before the dictionary, and the dictionary key is the
		// entry's own GetFileName value, not a name passed by the caller. Dictionary.Add throws on
		// an existing key.
		_entries.Add(entry);
		_entriesDict.Add(entry.GetFileName(), entry);

		return entry;
	}

	/// <summary>
	/// Removes an <see cref="ArchiveEntry"/> from archive by its filename
	/// </summary>
	/// <param name="entryName">Name of the file in the archive</param>
	public void RemoveEntry(string entryName)
	{
		// Lookup is case-insensitive; an unknown name does nothing instead of throwing.
		var index = IndexOfEntry(entryName);
		if (index >= 0)
			RemoveEntryAt(index);
	}


	/// <summary>
	/// Removes an archive <see cref="ArchiveEntry"/> by its index in the collection
	/// </summary>
	/// <param name="index">Index of the entry to delete</param>
	public void RemoveEntryAt(int index)
	{
		// Bounds are checked here as well as in the indexer used on the next line, so an invalid
		// index never reaches the removal.
		if (index < 0 || index >= _entries.Count) throw new ArgumentOutOfRangeException(StringResolver.Decode(-75757822));
		ArchiveEntry entry = this[index];
		_entries.RemoveAt(index);
		// The entry is dropped from both collections, but its stream is neither closed nor
		// disposed here.
		_entriesDict.Remove(entry.GetFileName());
	}


	/// <summary>
	/// Removes the entries which match with a regular expression.
	/// </summary>
	/// <param name="match">RegularExpression against which to match the entries</param>
	public void RemoveEntriesMatching(Regex match)
	{
		// Matching names are removed in place. After a removal, i and count both step back so the
		// entry shifted into slot i is tested next. Example: for [a, b, c] where b and c match,
		// i=1 removes b and the list becomes [a, c]; i goes back to 0 and count to 2, then i=1
		// tests c and removes it, leaving [a].
		for (int i = 0, count = _entries.Count; i < count; ++i)
		{
			string name = _entries[i].GetFileName();
			if (match.IsMatch(name))
			{
				_entries.RemoveAt(i);
				_entriesDict.Remove(name);
				--i;
				--count;
			}
		}
	}

	/// <summary>
	/// Replaces the file stream under the given <paramref name="entryName"/> with a new <paramref name="stream"/>
	/// </summary>
	/// <param name="entryName">Name of the entry, to be replaced</param>
	/// <param name="stream">New data stream to use instead</param>
	/// <param name="hasOwnership">Signals whether to take ownership over the stream (i.e. whether to close it)</param>
	public void SetEntryData(string entryName, Stream stream, bool hasOwnership)
	{
		// Unlike AddOrUpdateEntry, an unknown name throws here instead of adding an entry.
		var entry = GetEntry(entryName);
		if (entry == null)
		{
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75757799), StringResolver.Decode(-75757804));
		}
		
		// Only the data stream changes; name, attributes and compression level stay as they were.
		entry.SetStream(stream, hasOwnership);
	}

	/// <summary>
	/// Replaces the data of an existing entry in the archive or adds a new one if the given 
	/// <paramref name="entryName"/> can't be found in the archive.
	/// </summary>
	/// <param name="entryName">The name of the entry to replace or add</param>
	/// <param name="stream">The new data stream to use</param>
	/// <param name="hasOwnership">Signals whether to take ownership of the stream (i.e. whether to close it)</param>
	/// <param name="attributes">File attributes</param>
	public void AddOrUpdateEntry(string entryName, Stream stream, bool hasOwnership, FileAttributes attributes)
	{
		// Try to locate the entry by its name
		var entry = GetEntry(entryName);

		// When an entry exists, the attributes argument is ignored and only the stream is
		// replaced.
		if (entry != null)
		{
			// Entry found: replace the data stream
			entry.SetStream(stream, hasOwnership);
			// Returning here keeps the AddEntry call below from running for names that already
			// exist, since that call would throw on the duplicate.
			return;
		}

		// Entry not found by name, add a new one
		this.AddEntry(entryName, stream, hasOwnership, attributes);
	}

	/// <summary>
	/// Replaces the data of the entry with the specified name by a blob.
	/// </summary>
	/// <param name="entryName">Name of the entry.</param>
	/// <param name="blob">Blob to be used for file data.</param>
	public void SetEntryBytes(string entryName, byte[] blob)
	{
		var zae = this.GetEntry(entryName);
		if (zae == null)
		{
			// The entry must already exist; this method never adds one.
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75758390), StringResolver.Decode(-75757804));
		}

		// MemoryStream wraps the array without copying it, so changes made to blob before the
		// archive is saved show up in the saved data.
		var newData = new MemoryStream(blob);
		// The entry owns the wrapping stream.
		zae.SetStream(newData, true);
	}


	/// <summary>
	/// Saves the archive to the provided file path.
	/// </summary>
	/// <param name="entryName">Path to the zip file to write.</param>
	public void Save(string entryName)
	{
		// Saves without creating missing directories; a missing folder makes the FileStream
		// constructor throw.
		if (entryName == null || entryName.Length == 0) throw new ArgumentOutOfRangeException(StringResolver.Decode(-75758399));
		SaveToFile(entryName, false);
	}


	/// <summary>
	/// Saves the archive to the provided file path.
	/// </summary>
	/// <param name="entryName">Path to the zip file to write.</param>
	/// <param name="createDirectory">If true, the directory of the file is created when it doesn't exist.</param>
	public void SaveToFile(string entryName, bool createDirectory)
	{
		if (entryName == null || entryName.Length == 0) throw new ArgumentOutOfRangeException(StringResolver.Decode(-75758372));

		if (createDirectory)
		{
			// The path is made absolute first, so a bare file name resolves to a directory under
			// the current working directory.
			var path = Path.GetDirectoryName(Path.GetFullPath(entryName));
			if (!Directory.Exists(path))
			{
				Directory.CreateDirectory(path);
			}
		}

		// FileMode.Create truncates an existing file, and the using block closes the file, which
		// is why false is passed for closeStream.
		using (FileStream fs = new FileStream(entryName, FileMode.Create, FileAccess.ReadWrite))
		{
			this.SaveToStream(fs, false);
		}
	}


	/// <summary>
	/// Writes all entries and the central directory to the provided stream.
	/// </summary>
	/// <param name="output"></param>
	/// <param name="closeStream">Whether to close the stream at the end</param>
	public void SaveToStream(Stream output, bool closeStream)
	{
		// Null output throws before anything is written.
		if (output == null) throw new ArgumentNullException();
		Stream copyStream = null;

		// write into a seekable stream first
		if (!output.CanSeek)
		{
			copyStream = output;
			// Output that cannot seek is buffered in memory, and the whole image is copied to the
			// caller's stream at the end.
			output = new MemoryStream();
		}

		// Writing always starts at position 0 of the seekable stream, so the central directory
		// offset recorded later equals an absolute offset in the saved file.
		output.Position = 0;

		// Write the data of all entries
		for (int i = 0, count = _entries.Count; i < count; ++i)
		{
			// Entry data goes out in list order, and WriteCentralDirectory uses the same order for
			// the headers.
			_entries[i].WriteEntryData(output);
		}

		// Write central directory entries for all files
		WriteCentralDirectory(output);

		if (copyStream != null)
		{
			// The buffer is rewound here; MemoryStream.WriteTo copies the whole buffer whatever
			// the position.
			output.Position = 0;
			((MemoryStream)output).WriteTo(copyStream);
			// Only the temporary buffer is closed; output is then pointed back at the caller's
			// stream so closeStream acts on the stream the caller passed in.
			output.Close();
			output = copyStream;
		}

		if (closeStream)
			output.Close();
	}


	/// <summary>
	/// Loads the archive from the provided file path.
	/// </summary>
	/// <param name="filePath">Path to the zip file to read</param>
	public void LoadFromFile(string filePath)
	{
		// Checked before the file is opened.
		if (filePath == null || filePath.Length == 0)
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75758357));


		// The file is open only while LoadFromStream runs and is closed when this method returns.
		using (FileStream fromStream = new FileStream(filePath, FileMode.Open, FileAccess.Read))
		{
			LoadFromStream(fromStream, false);
		}
	}

	/// <summary>
	/// Loads the archive from the provided stream.
	/// </summary>
	/// <param name="stream"> A seekable stream to read the zip file from. </param>
	/// <param name="leaveOpen"> Whether to leave the input stream open at the end of file processing </param>
	public void LoadFromStream(Stream stream, bool leaveOpen)
	{
		if (stream == null)
			throw new ArgumentNullException(StringResolver.Decode(-75758362));

		// The end record is searched for in the last 65557 bytes at most; an archive without one
		// fails with BadArchiveException.
		var endOfCentralDir = FindEndOfCentralDirectory(stream, EndOfCentralDirectorySignature, MaxEndOfCentralDirectorySearch);
		if (endOfCentralDir < 0)
			throw new BadArchiveException(StringResolver.Decode(-75758339));

		// Size of the central directory
		stream.Position = endOfCentralDir + 12;
		// In the end of central directory record the central directory size is a 4-byte field 12
		// bytes after the signature.
		int sizeOfCentralDir = ReadInt32(stream);

		// The central directory is taken to end where the end record begins, so its start is the
		// end record's position minus its size. Example: with the record at 1000 and a size of
		// 200, reading starts at 800.
		long offset = endOfCentralDir - sizeOfCentralDir;
		// Reading starts from this computed position, not from the offset field stored in the
		// record.
		stream.Position = offset;

		// Central directory
		ReadCentralDirectory(stream);

		// Read entries in order of names in central directory
		LoadEntries(stream);

		if (!leaveOpen)
			stream.Close();
	}

	/// <summary>
	/// Removes all archive contents. 
	/// </summary>
	public void ClearEntries()
	{
		// Each entry closes its stream before the collections are emptied.
		int i = 0, count = _entries.Count;
		while (i < count)
		{
			_entries[i].CloseStream();
			i++;
		}

		_entries.Clear();
		_entriesDict.Clear();
	}


	/// <summary>
	/// Retrieves the index of a file in the archive.
	/// </summary>
	/// <param name="entryName">Filename</param>
	/// <returns>Index of archive entry whose name 
	/// is equal to <paramref name="entryName"/> (or <c>-1</c> if no such entry exists.</returns>
	public int IndexOfEntry(string entryName)
	{
		ArchiveEntry e;

		var retVal = -1;
		// The case-insensitive dictionary lookup confirms the name exists; the list is then
		// searched by reference to find the entry's position, giving -1 when the name is absent.
		if (_entriesDict.TryGetValue(entryName, out e))
		{
			for (int i = 0, count = _entries.Count; i < count; ++i)
			{
				if (_entries[i] == e)
				{
					retVal = i;
					break;
				}
			}
		}

		return retVal;
	}


	/// <summary>
	/// Retrieves the index of the first file in the archive matching the given <paramref name="match"/> <see cref="Regex"/>.
	/// </summary>
	/// <param name="match"></param>
	/// <returns>Index of the first entry</returns>
	public int FindIndexMatching(Regex match)
	{
		int entry = -1;
		// Scans in list order and stops at the first entry whose name matches; returns -1 when
		// none match.
		for (int i = 0, count = _entries.Count; i < count; ++i)
		{
			string name = _entries[i].GetFileName();
			if (match.IsMatch(name))
			{
				entry = i;
				break;
			}
		}

		return entry;
	}


	/// <summary>
	/// Writes the central directory headers of all entries followed by the end of central directory.
	/// </summary>
	/// <param name="outputStream">The stream where to write the data.</param>
	private void WriteCentralDirectory(Stream outputStream)
	{
		// The start of the headers is recorded so the end record can give both the directory's
		// size and its offset.
		long begin = outputStream.Position;

		for (int i = 0, count = _entries.Count; i < count; ++i)
		{
			_entries[i].WriteCentralHeader(outputStream);
		}

		// The end record must come right after the last header, because LoadFromStream derives the
		// directory start from the record's position minus the size.
		this.WriteEndOfCentralDirectory(outputStream, begin);
	}


	/// <summary>
	/// Writes the end of central directory record.
	/// </summary>
	/// <param name="outputStream">The stream where to write the EOF data.</param>
	/// <param name="begin">Position where the central directory starts.</param>
	private void WriteEndOfCentralDirectory(Stream outputStream, long begin)
	{
		if (outputStream == null)
			throw new ArgumentNullException(StringResolver.Decode(-75758505));

		// Size of the central directory
		int size = (int)(outputStream.Position - begin);

		// GetBytes writes the signature in host byte order, which is little endian on
		// little-endian machines.
		outputStream.Write(BitConverter.GetBytes(EndOfCentralDirectorySignature), 0, 4);

		// These are all in little endian
		byte zero = 0x0;
		// Four zero bytes fill the two 2-byte disk-number fields, so the archive is always written
		// as a single disk.
		outputStream.WriteByte(zero);
		outputStream.WriteByte(zero);
		outputStream.WriteByte(zero);
		outputStream.WriteByte(zero);

		// The entry count is truncated to 16 bits and written twice, once as the entries on this
		// disk and once as the total.
		var tmpBuf = BitConverter.GetBytes((short)_entries.Count);
		// First copy of the count: the entries on this disk.
		outputStream.Write(tmpBuf, 0, 2);
		// Second copy of the count: the total number of entries.
		outputStream.Write(tmpBuf, 0, 2);

		// Size of central directory (4 bytes)
		outputStream.Write(BitConverter.GetBytes(size), 0, 4);

		// Offset of central dir (4 bytes)
		outputStream.Write(BitConverter.GetBytes((int)begin), 0, 4);

		// Write comments length (2 bytes)
		outputStream.WriteByte(zero);
		// A zero comment length is always written, so no comment bytes follow the record.
		outputStream.WriteByte(zero);
	}


	/// <summary>
	///  Reads the headers of the central directory
	/// </summary>
	/// <param name="inputStream">The stream where to read</param>
	private void ReadCentralDirectory(Stream inputStream)
	{
		// Checked before any header is read.
		if (inputStream == null)
			throw new ArgumentNullException(StringResolver.Decode(-75758494));

		// Each pass consumes 4 bytes and stops at the first value that is not a central directory
		// signature. Each ReadCentralHeader call must leave the stream exactly at the next
		// signature for this to work.
		while (ReadInt32(inputStream) == CentralDirectorySignature)
		{
			var entry = new ArchiveEntry(this);
			entry.ReadCentralHeader(inputStream);
			// Entries are only added to the list here; the dictionary is filled later by
			// LoadEntries, once every header has been read.
			_entries.Add(entry);
		}
	}


	/// <summary>
	/// Prepares all entries for reading and registers them by their names
	/// </summary>
	/// <param name="inputStream">The stream to read from</param>
	private void LoadEntries(Stream inputStream)
	{
		if (inputStream == null)
			throw new ArgumentNullException();

		// Entries are prepared from the same stream the headers came from, so it must still be
		// readable and seekable.
		if (!inputStream.CanSeek || !inputStream.CanRead)
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75758471), StringResolver.Decode(-75758476));

		int i = _entriesDict.Count, count = _entries.Count;
		while (i < count)
		{
			ArchiveEntry e = _entries[i];
			// Called once per entry in central directory order, with the flag that decides whether
			// entry data is loaded now.
			e.PrepareForRead(inputStream, _loadEntryData);
			// Dictionary.Add throws when two loaded entries share a name, compared
			// case-insensitively; loading into an archive that already holds entries adds to the
			// existing list.
			_entriesDict.Add(e.GetFileName(), e);
			++i;
		}
	}

	/// <summary>
	/// Creates a new copy of this instance
	/// </summary>
	/// <returns></returns>
	public ZipArchive CloneArchive()
	{
		// MemberwiseClone copies every field, so the comment, its settings, the flags, the path
		// mapper and Filter refer to the same objects as in the original.
		var clone = (ZipArchive)this.MemberwiseClone();
		clone._entries = new List<ArchiveEntry>();
		// New collections are created so that adding or removing entries in the clone does not
		// change the original, and the comparer matches the one the constructor uses.
		clone._entriesDict = new Dictionary<string, ArchiveEntry>(StringComparer.OrdinalIgnoreCase);

		// Clone all entries so that they are not shared
		for (int i = 0, count = _entries.Count; i < count; ++i)
		{
			var clonedEntry = _entries[i].Clone();
			// AddExistingEntry keeps the clone's list and dictionary in step, in the original
			// order.
			clone.AddExistingEntry(clonedEntry);
		}

		return clone;
	}

	#endregion // Add/Remove/Replace/Extract files

	#region Misc

	/// <summary>
	/// Sets the comment of the archive together with its settings. 
	/// The comment is only taken over when <paramref name="settings"/> is not <c>None</c>.
	/// </summary>
	public void SetCommentWithEncoding(string comment, CipherSettings settings)
	{
		// An empty string is rejected the same way as null, each with ArgumentNullException.
		if (string.IsNullOrEmpty(comment))
		{
			throw new ArgumentNullException(StringResolver.Decode(-75758541));
		}

		// With CipherSettings.None the call returns without changing either the comment or its
		// settings.
		if (settings != CipherSettings.None)
		{
			_commentEncoding = settings;
			_comment = comment;
		}
	}


	/// <summary>
	/// Removes the comment and its settings.
	/// </summary>
	public void ClearComment()
	{
		// Clears the text and resets the settings to None together.
		_comment = null;
		_commentEncoding = CipherSettings.None;
	}


	/// <summary>
	/// Sets the comment and loads the archive from the specified file.
	/// </summary>
	public void LoadFromFileWithComment(string filePath, string comment)
	{
		// Both arguments are checked before any state changes.
		if (string.IsNullOrEmpty(filePath))
		{
			throw new ArgumentNullException(StringResolver.Decode(-75758130));
		}

		if (string.IsNullOrEmpty(comment))
		{
			throw new ArgumentNullException(StringResolver.Decode(-75758139));
		}

		// The comment is stored before loading, so it stays set even when LoadFromFile throws.
		_comment = comment;
		this.LoadFromFile(filePath);
	}


	/// <summary>
	/// Sets the comment and loads the archive from the specified stream.
	/// </summary>
	public void LoadFromStreamWithComment(Stream stream, bool leaveOpen, string comment)
	{
		// Null stream and empty comment are rejected before any state changes.
		if (stream == null)
			throw new ArgumentNullException(StringResolver.Decode(-75758128));

		if (string.IsNullOrEmpty(comment))
			throw new ArgumentNullException(StringResolver.Decode(-75758097));

		// The comment is stored before loading, so it stays set even when loading fails.
		_comment = comment;
		this.LoadFromStream(stream, leaveOpen);
	}

	#endregion // Misc

	#region Dispose

	/// <summary>
	/// Disposes all entries and drops the comment.
	/// </summary>
	public void Dispose()
	{
		// The null check guards the loop, but the collections are not emptied, so the disposed
		// entries stay in the list and the dictionary.
		if (_entries != null)
		{
			for (int i = 0, count = _entries.Count; i < count; ++i)
			{
				_entries[i].Dispose();
			}
		}

		// Only drops the reference to the text; the comment settings are left as they are.
		if (_comment != null)
			_comment = null;

		// Called after the entries are disposed and the comment reference is dropped.
		GC.SuppressFinalize(this);
	}

	#endregion // Dispose

	/// <summary>
	/// Delegate for obtaining a stream that decorates the given stream.
	/// </summary>
	/// <param name="input">Output stream to be decorated</param>
	/// <returns>Decorated output stream</returns>
	public delegate Stream StreamFilter(Stream input);
}

/// <summary>
/// Caption placed in a rectangle, with optional font and style names.
/// </summary>
/// <seealso cref="ZipArchive"/>
internal sealed class PositionedLabel
{
	#region Fields

	/// <summary>
	/// Bounds of the caption
	/// </summary>
	private RectangleF ryf;

	/// <summary>
	/// the caption text
	/// </summary>
	private string ryg;

	/// <summary>
	/// Returned by GetFontName and set by SetFontName; the constructor leaves it null.
	/// </summary>
	private string ryh;
	/// <summary>
	/// Returned by GetStyleName and set by SetStyleName; the constructor leaves it null.
	/// </summary>
	private string ryi;

	#endregion // Fields 

	#region Constructor

	/// <summary>
	/// instantiate the PositionedLabel class
	/// </summary>
	/// <param name="area">bounds of the caption</param>
	/// <param name="text">the caption text</param>
	public PositionedLabel(RectangleF area, string text)
	{
		// The area is stored first so that NormalizeBounds converts the caller's rectangle.
		ryf = area;

		ryg = text;
		// Bounds are converted to points once, here; SetBounds stores its rectangle without
		// converting it.
		NormalizeBounds();
	}

	#endregion // Constructor

	#region Properties


	/// <summary>
	/// gets the bounds of the caption
	/// </summary>
	public RectangleF GetBounds()
	{
		return this.ryf;
	}


	/// <summary>
	/// sets the bounds of the caption
	/// </summary>
	public void SetBounds(RectangleF area)
	{
		// Stored as given, with no unit conversion, unlike the constructor.
		ryf = area;
	}


	/// <summary>
	/// gets the style name
	/// </summary>
	internal string GetStyleName()
	{
		return this.ryi;
	}


	/// <summary>
	/// sets the style name
	/// </summary>
	internal void SetStyleName(string value)
	{
		this.ryi = value;
	}


	/// <summary>
	/// gets the font name
	/// </summary>
	internal string GetFontName()
	{
		return this.ryh;
	}


	/// <summary>
	/// sets the font name
	/// </summary>
	internal void SetFontName(string value)
	{
		this.ryh = value;
	}


	/// <summary>
	/// gets the caption text
	/// </summary>
	public string GetCaption()
	{
		return this.ryg;
	}


	/// <summary>
	/// sets the caption text
	/// </summary>
	public void SetCaption(string value)
	{
		this.ryg = value;
	}

	#endregion // Properties

	#region Methods

	/// <summary>
	/// Converts the bounds from the base unit to points
	/// </summary>
	internal void NormalizeBounds()
	{
		// A new converter is created on every call.
		DpiConverter um = new DpiConverter();

		// Each call converts the current bounds again, so calling it a second time converts bounds
		// that are already in points.
		this.ryf = um.FromBase(ryf, MeasureUnit2.Point);
	}

	#endregion // Methods
}

/// <summary>
/// Resolves the reference name of the current page target
/// </summary>
internal sealed class ReferenceNameResolver : DiagramLayoutBase
{
	#region Methods

	/// <summary>
	/// Picks the name by the runtime type of the current target: PdfPage4 is tested first, then
	/// PageElement. Any other target, including null, yields null.
	/// </summary>
	protected internal override string GetText(PageCanvas m)
	{
		string s = null;
		if (m.GetCurrentTarget() is PdfPage4)
		{
			// Reads the name from the reference of the root content returned by
			// ReferenceResolver.GetJv.
			s = ReferenceResolver.GetJv(m).GetRootContent().GetReference().GetName();
		}
		else if (m.GetCurrentTarget() is PageElement)
			s = ReferenceResolver.GetCff(m).GetHost().GetReference().GetName();
		// For a PageElement target the name comes from the host returned by
		// ReferenceResolver.GetCff.
		return s;
	}

	#endregion // Methods
}

/// <summary>
/// Collection of views whose changes are tracked
/// </summary>
internal sealed class ChangeTrackedList : ObjectCollection2, ISource
{
	#region Fields

	/// <summary>
	/// Holds one ValueReference per view, at the same index as the view in GetItems(); every add,
	/// insert and remove below changes both lists to keep the indexes aligned.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ObjectArray2 _segments = new ObjectArray2();

	#endregion // Fields

	#region Constructor

	public ChangeTrackedList()
	{
	}

	#endregion // Constructor

	#region Properties

	/// <summary>
	/// Gets the view at the specified index.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public DocumentView this[int index]
	{
		// The stored item is cast to DocumentView; an invalid index is handled by the items list.
		get { return (DocumentView)GetItems()[index]; }
	}

	#endregion // Properties

	#region Methods

	/// <summary>
	/// Adds a specified view to the collection.
	/// </summary>
	/// <param name="shape">The view to add.</param>
	/// <returns>The position in the collection that the view was added to.</returns>
	public int AddItem(DocumentView shape)
	{
		// Null views are rejected so that the two parallel lists never hold an empty slot.
		if (shape == null)
			throw new ArgumentNullException(StringResolver.Decode(-75564784));

		// Returns the index of the new view, which is always the last position.
		return AddTracked(shape);
	}


	/// <summary>
	/// Inserts a view at the specified position.
	/// </summary>
	/// <param name="index">The index to insert at.</param>
	/// <param name="shape">The view to add.</param>
	public void InsertItem(int index, DocumentView shape)
	{
		if (shape == null)
			throw new ArgumentNullException(StringResolver.Decode(-75564753));

		// Inserts at the same index in both lists, so later views move up together.
		InsertTracked(index, shape);
	}


	/// <summary>
	/// Removes the specified view from the collection.
	/// </summary>
	/// <param name="shape">The view to remove.</param>
	public void RemoveItem(DocumentView shape)
	{
		if (shape == null)
			throw new ArgumentNullException(StringResolver.Decode(-75564742));

		// Finds the view's index once and removes that slot from both lists.
		RemoveTracked(shape);
	}


	/// <summary>
	/// Removes the view in the specified index position from the collection.
	/// </summary>
	/// <param name="index">The zero-based index of the view to remove.</param>
	public void RemoveItemAt(int index)
	{
		// Removes the same slot from both lists.
		RemoveTrackedAt(index);
	}


	/// <summary>
	/// Gets the index of a specified view in the collection.
	/// </summary>
	/// <param name="shape">The view to locate.</param>
	/// <returns>The index of the view, if found in the collection; otherwise -1.</returns>
	public int IndexOfItem(DocumentView shape)
	{
		if (shape == null)
			throw new ArgumentNullException(StringResolver.Decode(-75564751));

		// The search runs over the views, not the ValueReference list.
		return GetItems().IndexOf(shape);
	}


	/// <summary>
	/// Checks whether the specified view exists in the collection.
	/// </summary>
	/// <param name="shape">The view to check.</param>
	/// <returns><c>true</c> if the view exists in the collection; otherwise <c>false</c></returns>
	public bool ContainsItem(DocumentView shape)
	{
		if (shape == null)
			throw new ArgumentNullException(StringResolver.Decode(-75565364));

		// Checks the views only, like IndexOfItem.
		return GetItems().Contains(shape);
	}


	/// <summary>
	/// Removes all views in the collection.
	/// </summary>
	public void ClearItems3()
	{
		// Empties both lists together.
		ClearTracked();
	}

	#endregion // Methods

	#region Private Helpers

	/// <summary>
	/// Add a view to the segments list.
	/// </summary>
	/// <param name="shape">The view to add.</param>
	private int AddTracked(DocumentView shape)
	{
		// The wrapper is added before the view, so both lists grow by one and the new view's index
		// is Count - 1.
		_segments.Add(new ValueReference(shape));
		GetItems().Add(shape);
		// Example: with 3 views already stored, the new view's index is 4 - 1 = 3.
		return GetItems().Count - 1;
	}


	/// <summary>
	/// Insert a view into the segments list.
	/// </summary>
	/// <param name="index">The index to insert at.</param>
	/// <param name="item">The view to add.</param>
	private void InsertTracked(int index, DocumentView item)
	{
		// Both lists take the new item at the same index, keeping them aligned.
		_segments.Insert(index, new ValueReference(item));
		GetItems().Insert(index, item);
	}


	/// <summary>
	/// Removes a view from the segments list.
	/// </summary>
	/// <param name="shape">The view to remove.</param>
	private void RemoveTracked(DocumentView shape)
	{
		// The index is found among the views and that slot is removed from both lists.
		int index = GetItems().IndexOf(shape);
		_segments.RemoveAt(index);
		GetItems().RemoveAt(index);
	}


	/// <summary>
	/// Removes a view from the segments list.
	/// </summary>
	/// <param name="index">Index to remove.</param>
	private void RemoveTrackedAt(int index)
	{
		// The wrapper slot is removed before the view slot.
		_segments.RemoveAt(index);
		GetItems().RemoveAt(index);
	}


	/// <summary>
	/// Clear all views from the segments list.
	/// </summary>
	private void ClearTracked()
	{
		// The wrapper list is cleared before the views.
		_segments.Clear();
		GetItems().Clear();
	}

	#endregion // Private Helpers

	/// <summary>
	/// Provide returns the ValueReference list, not the views themselves.
	/// </summary>
	[SpecialName]
	public PdfObject2 Provide()
	{
		return _segments;
	}
}

/// <summary>
/// Internal helper that maps a code value to a .NET encoding
/// </summary>
internal static class EncodingSelector
{
	/// <summary>
	/// Maps a code value to an encoding; only 0 and 1 are recognized.
	/// </summary>
	internal static Encoding GetEncoding(ushort codePage)
	{
		// Any value above 1 gives null, so callers must handle a null result.
		if (codePage > 1)
			return null;

		// Both 0 and 1 map to big-endian UTF-16.
		return Encoding.BigEndianUnicode;
	}
}
