/*
 * Builds a ManifestEntry from a path, a byte array or a node. Path and byte input first try the
 * CodecFactory route when useFactory is set. Failing that, a path goes to exactly one reader
 * chosen by the lowercased suffix of its name, while bytes are tried as an archive and then as a
 * file source. Every reader ends by constructing ManifestEntry either from storage and attributes
 * or, for archives, from statistics and two values read from the stream.
 */
using System;
using System.Globalization;

internal sealed class ModuleLoader {
    /// <summary>
    /// Static and set to true; nothing in this class assigns it, so both the path and byte
    /// overloads always try the factory route first.
    /// </summary>
    private static bool useFactory = true;

    public static ManifestEntry Load(string path) {
        if (path == null || path.Length == 0)
            return null;
        ManifestEntry entry;
        string ll;
        // Suffix tests use the name trimmed by RenderNodeBase.TrimKnownSuffix, but the factory and
        // file-source readers receive the untouched path.
        string fileName = RenderNodeBase.TrimKnownSuffix(path);
        bool urlCheck = ReservedWords.IsKeyword(path);
        byte[] bytes;
        // Computed outside the try, like the trimming, the keyword test and the factory attempt,
        // so exceptions from these reach the caller instead of becoming null. A true urlCheck
        // forces this to false.
        bool factoryCheck = !urlCheck && CodecFactory.jns(fileName);
        entry = null;
        if (useFactory) {
            entry = LoadFromFactory(path, (byte[])null);
            if (entry != null) {
                return entry;
            }
        }
        try {
            ll = fileName.ToLowerInvariant();
            // Branches are tested in order and the first match wins: urlCheck or either of the
            // first two suffixes beats factoryCheck, which beats every suffix test below it.
            if (urlCheck || ll.EndsWith(StringTable.qdu(-1703006837)) || ll.EndsWith(StringTable.qdu(-1703006848)))
                entry = LoadFromFileSource(path, null);
            else if (factoryCheck)
                entry = LoadFromFileLoader(path);
            else if (ll.EndsWith(StringTable.qdu(-1703006819)) || ll.EndsWith(StringTable.qdu(-1703006806)))
                entry = LoadFromArchiveFile(path);
            else if (ll.EndsWith(StringTable.qdu(-1703006809)) || ll.EndsWith(StringTable.qdu(-1703006797))) {
                // The whole file is read and decompressed in memory, the first suffix through
                // Decompressor.uoo and the second through GZipReader.nld, and the bytes are then
                // opened as an archive.
                if (ll.EndsWith(StringTable.qdu(-1703006809))) {
                    bytes = Decompressor.uoo(FileReader.gpw(fileName));
                } else {
                    bytes = GZipReader.nld(FileReader.gpw(fileName));
                }
                entry = LoadFromArchiveBytes(bytes);
            } else {
                // Names matching nothing else are tried as an indexed archive path, which returns
                // null when the marker is absent.
                entry = LoadFromIndexedPath(fileName);
            }
        } catch (Exception) {
            entry = null;
        }
        return entry;
    }

    public static ManifestEntry Load(byte[] bytes) {
        if (bytes == null || bytes.Length == 0)
            return null;
        ManifestEntry entry = null;
        if (useFactory) {
            entry = LoadFromFactory((string)null, bytes);
            if (entry != null) {
                return entry;
            }
        }
        // The bytes are tried as an archive and, only if that throws or returns null, as a file
        // source; each failure is swallowed, so the result is null when both fail.
        try {
            entry = LoadFromArchiveBytes(bytes);
        } catch (Exception) { }
        if (entry == null) {
            try {
                entry = LoadFromFileSource(null, bytes);
            } catch (Exception) { }
        }
        return entry;
    }

    public static ManifestEntry Load(RenderNodeBase node) {
        return LoadFromNode(node);
    }

    private static ManifestEntry LoadFromFactory(string path, byte[] bytes) {
        RenderNodeBase node;
        ImageParser parser;
        if (path != null)
            parser = ImageParser.npd(path);
        else {
            parser = ImageParser.npd(bytes);
        }
        node = CodecFactory.jns(parser);
        if (node == null)
            return null;
        return LoadFromNode(node);
    }

    private static ManifestEntry LoadFromIndexedPath(string path) {
        string basePath = null;
        int index = 0;
        // The marker must start after the first character (position > 0). The base path is cut at
        // position + 4 and the index is parsed from the text starting at position + 5; a
        // FormatException becomes a LoadException, which Load(string) turns into null.
        int position = path.ToLowerInvariant().IndexOf(StringTable.qdu(-1703006898), StringComparison.Ordinal);
        if (position > 0) {
            try {
                basePath = StreamHelper.jos(path, 0, position + 4);
                index = Convert.ToInt32(path.Substring(position + 5), CultureInfo.InvariantCulture);
            } catch (FormatException ex) {
                throw new LoadException(ex.Message, ex);
            }
            ArchiveStream archiveStream = new ArchiveStream(basePath, index);
            ManifestEntry entry;
            try {
                entry = LoadFromArchive(archiveStream);
            } finally {
                archiveStream.vij();
            }
            return entry;
        }
        return null;
    }

    private static ManifestEntry LoadFromArchiveFile(string path) {
        using (ArchiveStream archiveStream = new ArchiveStream(path)) {
            return LoadFromArchive(archiveStream);
        }
    }

    private static ManifestEntry LoadFromArchiveBytes(byte[] bytes) {
        using (ArchiveStream archiveStream = new ArchiveStream(bytes)) {
            return LoadFromArchive(archiveStream);
        }
    }

    private static ManifestEntry LoadFromArchive(ArchiveStream stream) {
        // vhx(false) runs before vif and vhz are read, so the statistics and both values come from
        // the prepared stream.
        stream.vhx(false);
        ConnectionStatistics statistics = stream.vif();
        return new ManifestEntry(statistics, stream.vhz().vjn, stream.vhz().vjq);
    }

    private static ManifestEntry LoadFromFileSource(string path, byte[] bytes) {
        FileSource source = new FileSource(path, (string)null, bytes, (byte[])null);
        return new ManifestEntry(source.GetStorage(), source.GetAttributes());
    }

    private static ManifestEntry LoadFromFileLoader(string path) {
        FileLoader loader = new FileLoader(path, null);
        return new ManifestEntry(loader.GetStorage(), loader.GetAttributes());
    }

    private static ManifestEntry LoadFromNode(RenderNodeBase node) {
        return new ManifestEntry(node.GetStorage(), node.GetAttributes());
    }
}
