/*
 * Reads a table of resource entries from a binary reader and loads each entry's child object only
 * when it is asked for. ReadFrom fills the entry table, and GetChild later seeks to each entry's
 * data and caches the result. WriteTo reloads every child from the source before writing it.
 * ReadElements fills the child cache directly from a stream, without using the entry table.
 */
using System;
using System.Collections.Generic;
using System.IO;

internal sealed class ResourceDirectory : DocumentElement
{
	private Dictionary<uint, VersionNumber> entries;

	private Dictionary<uint, LazyObjectRef> children;

	/// <summary>
	/// The child's data starts at this directory's Offset() plus the entry's revision value; for
	/// example, offset 100 and revision 20 seek to byte 120. Because the reader position is pushed
	/// first and popped at the end, the caller's read position is unchanged afterwards.
	/// </summary>
	private LazyObjectRef LoadChild(BinaryPacketReader reader, VersionNumber entry) {
		reader.PushPosition();
		long num = Offset() + entry.GetRevision();
		reader.Seek(num, SeekOrigin.Begin);
		LazyObjectRef item = new LazyObjectRef(GetOwner(), entry.GetBuildNumber());
		item.zdy(num);
		item.ReadFrom(reader);
		reader.PopPosition();
		return item;
	}

	public LazyObjectRef GetChild(uint code) {
		LazyObjectRef value;
		// A missing code falls back to the entry stored under KeyTable.HashKey001. A miss is
		// cached as null, so the same code is never read twice.
		if ( !children.TryGetValue(code, out value) && entries != null ) {
			VersionNumber entry;
			if ( entries.TryGetValue(code, out entry) || entries.TryGetValue(KeyTable.HashKey001, out entry) ) {
				value = LoadChild(GetSource(), entry);
			} else {
				value = null;
			}
			children[code] = value;
		}
		return value;
	}

	public override void ReadFrom(BinaryPacketReader data) {
		ushort num = data.ReadUInt16();
		entries = new Dictionary<uint, VersionNumber>(num);
		children = new Dictionary<uint, LazyObjectRef>(num);
		for ( int i = 0; i < num; i++ ) {
			VersionNumber entry = new VersionNumber();
			entry.Load( data );
			entries[entry.GetBuildNumber()] = entry;
		}
	}

	internal override void WriteTo(BinarySerializer writer) {
		writer.WriteUInt16( (ushort)entries.Count );
		foreach ( uint key in entries.Keys ) {
			LoadChild( GetSource(), entries[key] ).WriteTo( writer );
		}
	}

	internal override void ReadElements(BinaryPacketReader data) {
		ushort count = data.ReadUInt16();
		children = new Dictionary<uint, LazyObjectRef>( count );
		for ( int i = 0; i < count; i++ ) {
			uint key = data.ReadUInt32();
			// Items keyed HashKey016 are not stored in the child cache.
			if ( key != KeyTable.HashKey016 ) {
				LazyObjectRef item = new LazyObjectRef( GetOwner(), key );
				item.ReadElements( data );
				children[key] = item;
			}
		}
	}
}
