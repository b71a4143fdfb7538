/*
 * Produces byte results by pushing input through a ByteSink chosen by algorithm name, and
 * translates names through two lookup tables filled once in the constructor. GetReader asks the
 * shared ArchiveProvider for a sink. ReadEntry and ReadEntryBytes each obtain a sink and hand it
 * on: ReadEntry to ReadAll, which drains a stream in chunks, and ReadEntryBytes to ReadBlock,
 * which takes one byte range. Both finish the same way: the sink reports a length through
 * ReadInt32, an array of that size is allocated, and WriteFrom fills it from index 0. MapName and
 * MapNameUpper only read the tables, which are written nowhere but the constructor.
 */
using System;
using System.IO;
using System.Collections.Generic;

sealed class ResourceReader  {
    /// <summary>
    /// Forward table read by MapName. Several keys map to the same value, and a key assigned twice
    /// keeps the last value written.
    /// </summary>
    private readonly Dictionary<string, string> padMappings = new Dictionary<string, string>();
    /// <summary>
    /// Table read by MapNameUpper. Lookups upper-case the name first, so a stored key containing
    /// lower-case letters can never be matched.
    /// </summary>
    private readonly Dictionary<string, string> reverseMappings = new Dictionary<string, string>();
    /// <summary>
    /// Every sink comes from this one provider instance, whether through GetReader or directly in
    /// ReadEntryBytes.
    /// </summary>
    private ArchiveProvider _provider = new ArchiveProvider();

    internal ResourceReader() {
        padMappings[StringResolver.Decode(-75933375)] = StringResolver.Decode(-75933365);
        padMappings[StringResolver.Decode(-75933330)] = StringResolver.Decode(-75933326);
        padMappings[StringResolver.Decode(-75933431)] = StringResolver.Decode(-75594432);
        padMappings[StringResolver.Decode(-75933398)] = StringResolver.Decode(-75933385);
        padMappings[StringResolver.Decode(-75934016)] = StringResolver.Decode(-75933971);
        padMappings[StringResolver.Decode(-75933954)] = StringResolver.Decode(-75934067);
        padMappings[StringResolver.Decode(-75933182)] = StringResolver.Decode(-75933365);
        padMappings[StringResolver.Decode(-75933143)] = StringResolver.Decode(-75933326);
        padMappings[StringResolver.Decode(-75932720)] = StringResolver.Decode(-75594432);
        padMappings[StringResolver.Decode(-75932676)] = StringResolver.Decode(-75933385);
        padMappings[StringResolver.Decode(-75932776)] = StringResolver.Decode(-75933971);
        padMappings[StringResolver.Decode(-75933375)] = StringResolver.Decode(-75933365);
        padMappings[StringResolver.Decode(-75932764)] = StringResolver.Decode(-75933326);
        padMappings[StringResolver.Decode(-75932823)] = StringResolver.Decode(-75594432);
        padMappings[StringResolver.Decode(-75934051)] = StringResolver.Decode(-75933385);
        padMappings[StringResolver.Decode(-75934018)] = StringResolver.Decode(-75933971);
        padMappings[StringResolver.Decode(-75932898)] = StringResolver.Decode(-75934067);
        reverseMappings[StringResolver.Decode(-75933365)] = StringResolver.Decode(-75933375);
        reverseMappings[StringResolver.Decode(-75934117)] = StringResolver.Decode(-75933375);
        reverseMappings[StringResolver.Decode(-75933326)] = StringResolver.Decode(-75933330);
        reverseMappings[StringResolver.Decode(-75934122)] = StringResolver.Decode(-75933330);
        reverseMappings[StringResolver.Decode(-75594432)] = StringResolver.Decode(-75933431);
        reverseMappings[StringResolver.Decode(-75934110)] = StringResolver.Decode(-75933431);
        reverseMappings[StringResolver.Decode(-75933385)] = StringResolver.Decode(-75933398);
        reverseMappings[StringResolver.Decode(-75934084)] = StringResolver.Decode(-75933398);
        reverseMappings[StringResolver.Decode(-75933971)] = StringResolver.Decode(-75934016);
        reverseMappings[StringResolver.Decode(-75934194)] = StringResolver.Decode(-75934016);
        reverseMappings[StringResolver.Decode(-75934067)] = StringResolver.Decode(-75933954);
        reverseMappings[StringResolver.Decode(-75934184)] = StringResolver.Decode(-75933954);
    }

    internal ByteSink GetReader(string algorithm) {
        return this._provider.GetSink(algorithm);
    }

    internal byte[] ReadEntry(Stream input, string algorithm) {
        ByteSink sink = GetReader(algorithm);
        return ReadAll(input, sink);
    }

    /// <summary>
    /// Reuses the sink it is given; ReadEntry supplies one just obtained from GetReader.
    /// </summary>
    internal byte[] ReadAll(Stream input, ByteSink sink) {
        byte[] buffer = new byte[8192];
        int count;
        // Read may return fewer bytes than requested, so only count bytes go to the sink, and the
        // loop ends when Read returns 0. For example, a 20000-byte stream arrives as 8192, 8192
        // and 3616 bytes.
        while ((count = input.Read(buffer, 0, buffer.Length)) > 0) {
            sink.WriteBytes(buffer, 0, count);
        }
        // The result size comes from the sink, not from how many bytes were read; WriteFrom then
        // fills the new array starting at index 0.
        byte[] result = new byte[sink.ReadInt32()];
        sink.WriteFrom(result, 0);
        return result;
    }

    internal string MapName(string name) {
        string value;
        // Names without an entry pass through unchanged instead of failing.
        if (padMappings.TryGetValue(name, out value)) {
            return value;
        } else {
            return name;
        }
    }

    internal string MapNameUpper(string name) {
        string value;
        // When the upper-cased name has no entry, TryGetValue leaves value null and null is
        // returned. A null name throws before any lookup happens.
        reverseMappings.TryGetValue(name.ToUpperInvariant(), out value);
        return value;
    }

    internal byte[] ReadEntryBytes(string algorithm, byte[] info) {
        return this.ReadBlock(this._provider.GetSink(algorithm), info, 0, info.Length);
    }

    internal byte[] ReadBlock(ByteSink sink, byte[] info, int offset, int length) {
        // Only the length bytes starting at offset are fed to the sink; the rest of info is
        // ignored.
        sink.WriteBytes(info, offset, length);
        byte[] result = new byte[sink.ReadInt32()];
        sink.WriteFrom(result, 0);
        return result;
    }
}
