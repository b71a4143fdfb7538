/*
 * Lets callers test for and open files whose path breaks the classic Windows limits of 248
 * characters per folder and 260 per full path. Existence checks switch to extended-length paths
 * above the folder limit. ResolveLongPath and ShortenPath swap an over-long folder for a shorter
 * one: first its 8.3 short name, otherwise a junction in the temp folder that points at it.
 * Results are cached per folder under a lock.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

internal static class LongPathHelper {
    [DllImport("kernel32.dll", SetLastError=true, CharSet=CharSet.Unicode)] private static extern uint GetFileAttributesW(string lpFileName);

    [DllImport("kernel32.dll", SetLastError=true, CharSet=CharSet.Unicode)] private static extern uint GetShortPathNameW(string lpszLongPath, StringBuilder lpszShortPath, uint cchBuffer);

    [DllImport("kernel32.dll", SetLastError=true, CharSet=CharSet.Unicode)] private static extern IntPtr CreateFileW(string lpFileName, uint dwDesiredAccess, uint dwShareMode, IntPtr lpSecurityAttributes, uint dwCreationDisposition, uint dwFlagsAndAttributes, IntPtr hTemplateFile);

    [DllImport("kernel32.dll", SetLastError=true)] private static extern bool DeviceIoControl(IntPtr hDevice, uint dwIoControlCode, byte[] lpInBuffer, uint nInBufferSize, IntPtr lpOutBuffer, uint nOutBufferSize, out uint lpBytesReturned, IntPtr lpOverlapped);

    [DllImport("kernel32.dll", SetLastError=true)] private static extern bool CloseHandle(IntPtr hObject);

    private static readonly object SyncRoot = new object();
    /// <summary>
    /// Keys are trimmed long folders and values are the short-name folder or junction standing in
    /// for them; lookup ignores case, and all access happens under SyncRoot.
    /// </summary>
    private static readonly Dictionary<string, string> ResolvedDirectories = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
    private static readonly IntPtr InvalidHandleValue = new IntPtr(-1);

    /// <summary>
    /// When GetFullPath rejects the input as too long, a rooted path is returned unchanged and a
    /// relative one is joined to the current directory, so '..' segments are not collapsed in that
    /// case; other exceptions propagate.
    /// </summary>
    public static string NormalizePath(string path) {
        string result;
        try {
            result = Path.GetFullPath(path);
        } catch (PathTooLongException) {
            if (Path.IsPathRooted(path)) {
                result = path;
            } else {
                result = Path.Combine(Environment.CurrentDirectory, path);
            }
        }
        return result;
    }

    /// <summary>
    /// Nothing is added for a null list, an empty path, or a path whose folder is empty or can't be
    /// normalized, such as a bare file name or a root itself; otherwise the folder is added unless
    /// a case-insensitive match is already present.
    /// </summary>
    public static void AddUniqueParentDirectory(List<string> directories, string filePath) {
        string directory;
        if (directories == null || string.IsNullOrEmpty(filePath)) {
            return;
        }
        try {
            directory = NormalizePath(Path.GetDirectoryName(filePath));
        } catch (Exception) {
            return;
        }
        if (string.IsNullOrEmpty(directory)) {
            return;
        }
        foreach (string existing in directories) {
            if (string.Equals(existing, directory, StringComparison.OrdinalIgnoreCase)) {
                return;
            }
        }
        directories.Add(directory);
    }

    public static string BuildDescriptor(string prefix, string directory, List<string> searchPaths, string detail, string suffix) {
        string[] parts = new string[12];
        parts[0] = prefix;
        parts[1] = StringResolver.Decode(-75731721);
        parts[2] = directory;
        parts[3] = StringResolver.Decode(-75731837);
        parts[4] = string.Join(StringResolver.Decode(-75683172), searchPaths.ToArray());
        parts[5] = StringResolver.Decode(-75731823);
        parts[6] = detail;
        parts[7] = StringResolver.Decode(-75731782);
        parts[8] = directory;
        parts[9] = StringResolver.Decode(-75731877);
        parts[10] = suffix;
        parts[11] = StringResolver.Decode(-75678977);
        return string.Concat(parts);
    }

    /// <summary>
    /// Paths under 248 characters, or any path off NT, go to File.Exists. Longer ones use
    /// GetFileAttributesW on the extended-length form, where uint.MaxValue means the lookup failed
    /// and bit 0x10 marks a directory, so folders count as missing. DirectoryExists runs the same
    /// test with that bit required.
    /// </summary>
    public static bool FileExists(string path) {
        if (string.IsNullOrEmpty(path)) {
            return false;
        }
        if (path.Length < 248 || !IsWindowsNT()) {
            return File.Exists(path);
        }
        uint attributes = GetFileAttributesW(ToExtendedPath(path));
        return attributes != uint.MaxValue && (attributes & 0x10) == 0;
    }

    public static bool DirectoryExists(string path) {
        if (string.IsNullOrEmpty(path)) {
            return false;
        }
        if (path.Length < 248 || !IsWindowsNT()) {
            return Directory.Exists(path);
        }
        uint attributes = GetFileAttributesW(ToExtendedPath(path));
        return attributes != uint.MaxValue && (attributes & 0x10) != 0;
    }

    /// <summary>
    /// Returns the original string when not on NT, or when the trimmed folder is under 248
    /// characters and folder plus separator plus name is under 260. A 200-character folder with a
    /// 70-character name totals 271 and is resolved into a folder, without a trailing separator,
    /// through which the file opens at normal length.
    /// </summary>
    public static string ResolveLongPath(string directory, string fileName) {
        string resolved, result;
        string original = directory;
        directory = TrimTrailingSeparators(directory);
        if (!IsWindowsNT() || directory.Length < 248 && directory.Length + 1 + fileName.Length < 260) {
            return original;
        }
        lock (SyncRoot) {
            // A cached folder is reused only if this file is visible through it now; a different
            // name or a removed junction triggers fresh resolution that overwrites the entry.
            if (ResolvedDirectories.TryGetValue(directory, out resolved) && FileExistsRaw(Path.Combine(resolved, fileName))) {
                result = resolved;
            } else {
                // The short name changes nothing on disk, so it is tried first; if the junction
                // step throws, nothing is cached.
                resolved = TryGetShortPath(directory, fileName);
                if (resolved == null) {
                    resolved = CreateJunctionFallback(directory, fileName);
                }
                ResolvedDirectories[directory] = resolved;
                result = resolved;
            }
        }
        return result;
    }

    /// <summary>
    /// Splits at the last '\' or '/', resolves the folder and rejoins the name. A 250-character
    /// path with a 240-character folder passes both of ResolveLongPath's limits and comes back
    /// unchanged.
    /// </summary>
    public static string ShortenPath(string path) {
        if (!IsWindowsNT() || string.IsNullOrEmpty(path) || path.Length < 248) {
            return path;
        }
        int separator = Math.Max(path.LastIndexOf('\\'), path.LastIndexOf('/'));
        if (separator <= 0) {
            return path;
        }
        string fileName = path.Substring(separator + 1);
        return Path.Combine(ResolveLongPath(path.Substring(0, separator), fileName), fileName);
    }

    private static bool FileExistsRaw(string path) {
        uint attributes = GetFileAttributesW(path);
        return attributes != uint.MaxValue && (attributes & 0x10) == 0;
    }

    /// <summary>
    /// Returns the folder's 8.3 form only if it fits both limits and the file can be reached
    /// through it; any API failure or exception gives null.
    /// </summary>
    private static string TryGetShortPath(string directory, string fileName) {
        try {
            string extendedPath = ToExtendedPath(directory);
            // The short form is normally no longer than the input; if the API still needs more, it
            // returns the required size including the terminator and the call is retried once.
            StringBuilder buffer = new StringBuilder(extendedPath.Length + 1);
            uint length = GetShortPathNameW(extendedPath, buffer, (uint)buffer.Capacity);
            if (length == 0) {
                return null;
            }
            if (length > buffer.Capacity) {
                buffer = new StringBuilder((int)length + 1);
                length = GetShortPathNameW(extendedPath, buffer, (uint)buffer.Capacity);
                if (length == 0 || length > buffer.Capacity) {
                    return null;
                }
            }
            string shortPath = FromExtendedPath(buffer.ToString());
            if (shortPath.Length < 248 && shortPath.Length + 1 + fileName.Length < 260 && FileExistsRaw(Path.Combine(shortPath, fileName))) {
                return shortPath;
            }
        } catch (Exception) {
        }
        return null;
    }

    /// <summary>
    /// The junction name is a fixed prefix plus a hash of the target, so a folder always maps to
    /// the same link and can reuse one made earlier. Throws for targets starting with the prefix
    /// ToExtendedPath rewrites, when the temp location itself breaks the limits, or when the link
    /// fails or doesn't expose the file.
    /// </summary>
    private static string CreateJunctionFallback(string directory, string fileName) {
        string target = FromExtendedPath(directory);
        if (target.StartsWith(StringResolver.Decode(-75673243), StringComparison.Ordinal)) {
            throw new Exception(StringResolver.Decode(-75731947) + directory.Length.ToString() + StringResolver.Decode(-75731520) + 260.ToString() + StringResolver.Decode(-75731559) + directory);
        }
        string junctionName = StringResolver.Decode(-75731588) + HashPath(target);
        string junction = Path.Combine(Path.GetTempPath(), junctionName);
        if (junction.Length >= 248 || junction.Length + 1 + fileName.Length >= 260) {
            throw new Exception(StringResolver.Decode(-75731947) + directory.Length.ToString() + StringResolver.Decode(-75731709) + directory);
        }
        string candidate = Path.Combine(junction, fileName);
        if (FileExistsRaw(candidate)) {
            return junction;
        }
        try {
            // The folder is created empty first because the reparse point is set on an existing
            // directory.
            if (!Directory.Exists(junction)) {
                Directory.CreateDirectory(junction);
            }
            CreateJunction(junction, target);
        } catch (Exception ex) {
            if (FileExistsRaw(candidate)) {
                return junction;
            }
            string[] message = new string[10];
            message[0] = StringResolver.Decode(-75731947);
            message[1] = directory.Length.ToString();
            message[2] = StringResolver.Decode(-75731520);
            message[3] = 260.ToString();
            message[4] = StringResolver.Decode(-75732229);
            message[5] = Path.GetTempPath();
            message[6] = StringResolver.Decode(-75668036);
            message[7] = ex.Message;
            message[8] = StringResolver.Decode(-75732290);
            message[9] = directory;
            throw new Exception(string.Concat(message));
        }
        if (!FileExistsRaw(candidate)) {
            string[] message = new string[8];
            message[0] = StringResolver.Decode(-75731947);
            message[1] = directory.Length.ToString();
            message[2] = StringResolver.Decode(-75732375);
            message[3] = junction;
            message[4] = StringResolver.Decode(-75732480);
            message[5] = fileName;
            message[6] = StringResolver.Decode(-75732439);
            message[7] = directory;
            throw new Exception(string.Concat(message));
        }
        return junction;
    }

    /// <summary>
    /// Hand-builds a mount-point reparse buffer: 4-byte tag, 2-byte data length, 2 reserved bytes,
    /// the byte offset and length of the substitute and print names, then both UTF-16 names, each
    /// followed by a 2-byte null left zero by allocation.
    /// </summary>
    private static void CreateJunction(string junctionPath, string targetPath) {
        string substituteName = StringResolver.Decode(-75732005) + targetPath;
        byte[] substituteBytes = Encoding.Unicode.GetBytes(substituteName);
        byte[] printBytes = Encoding.Unicode.GetBytes(targetPath);
        // For a 14-character substitute name and a 10-character target: 28 + 2 + 20 + 2 = 52 bytes
        // of names, dataLength 60 with the four offset and length fields, and a 68-byte buffer
        // with the header.
        int pathBufferLength = substituteBytes.Length + 2 + printBytes.Length + 2;
        int dataLength = 8 + pathBufferLength;
        byte[] buffer = new byte[8 + dataLength];
        WriteUInt32(buffer, 0, 2684354563u);
        WriteUInt16(buffer, 4, dataLength);
        WriteUInt16(buffer, 6, 0);
        WriteUInt16(buffer, 8, 0);
        WriteUInt16(buffer, 10, substituteBytes.Length);
        WriteUInt16(buffer, 12, substituteBytes.Length + 2);
        WriteUInt16(buffer, 14, printBytes.Length);
        Buffer.BlockCopy(substituteBytes, 0, buffer, 16, substituteBytes.Length);
        Buffer.BlockCopy(printBytes, 0, buffer, 16 + substituteBytes.Length + 2, printBytes.Length);
        // GENERIC_WRITE, no sharing and OPEN_EXISTING, with backup-semantics and
        // open-reparse-point flags, which are needed for a handle on the directory itself;
        // 0x000900A4 below is FSCTL_SET_REPARSE_POINT, and the handle is closed in finally.
        IntPtr handle = CreateFileW(junctionPath, 0x40000000, 0, IntPtr.Zero, 3, 0x02200000, IntPtr.Zero);
        if (handle == InvalidHandleValue) {
            throw new System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error());
        }
        try {
            uint bytesReturned;
            if (!DeviceIoControl(handle, 0x000900A4u, buffer, (uint)buffer.Length, IntPtr.Zero, 0, out bytesReturned, IntPtr.Zero)) {
                throw new System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error());
            }
        } finally {
            CloseHandle(handle);
        }
    }

    private static void WriteUInt32(byte[] buffer, int offset, uint value) {
        buffer[offset] = (byte)value;
        buffer[offset + 1] = (byte)(value >> 8);
        buffer[offset + 2] = (byte)(value >> 16);
        buffer[offset + 3] = (byte)(value >> 24);
    }

    private static void WriteUInt16(byte[] buffer, int offset, int value) {
        buffer[offset] = (byte)value;
        buffer[offset + 1] = (byte)(value >> 8);
    }

    /// <summary>
    /// 64-bit FNV-1a over the upper-cased path, so paths differing only in case share one junction,
    /// matching the case-insensitive cache; the multiply wraps in the default unchecked context.
    /// </summary>
    private static string HashPath(string path) {
        ulong hash = 0xCBF29CE484222325UL;
        string upper = path.ToUpperInvariant();
        for (int i = 0; i < upper.Length; i++) {
            hash ^= upper[i];
            hash *= 0x100000001B3UL;
        }
        return hash.ToString(StringResolver.Decode(-75732010));
    }

    /// <summary>
    /// Stops at 3 characters, so a root such as 'C:\' keeps its separator.
    /// </summary>
    private static string TrimTrailingSeparators(string path) {
        while (path.Length > 3 && (path[path.Length - 1] == '\\' || path[path.Length - 1] == '/')) {
            path = path.Substring(0, path.Length - 1);
        }
        return path;
    }

    /// <summary>
    /// Already-prefixed paths pass through, and paths with the other prefix have its two characters
    /// swapped for a longer marker. The rest gain the plain marker and have '/' turned into '\',
    /// since Windows does not normalize extended-length paths.
    /// </summary>
    private static string ToExtendedPath(string path) {
        if (path.StartsWith(StringResolver.Decode(-75731988), StringComparison.Ordinal)) {
            return path;
        }
        if (path.StartsWith(StringResolver.Decode(-75673243), StringComparison.Ordinal)) {
            return StringResolver.Decode(-75731973) + path.Substring(2);
        }
        return StringResolver.Decode(-75731988) + path.Replace('/', '\\');
    }

    /// <summary>
    /// Undoes ToExtendedPath by dropping the first 8 or 4 characters, restoring the two-character
    /// prefix in the first case.
    /// </summary>
    private static string FromExtendedPath(string path) {
        if (path.StartsWith(StringResolver.Decode(-75731973), StringComparison.Ordinal)) {
            return StringResolver.Decode(-75673243) + path.Substring(8);
        }
        if (path.StartsWith(StringResolver.Decode(-75731988), StringComparison.Ordinal)) {
            return path.Substring(4);
        }
        return path;
    }

    private static bool IsWindowsNT() {
        return Environment.OSVersion.Platform == PlatformID.Win32NT;
    }
}
