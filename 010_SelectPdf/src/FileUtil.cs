/*
 * Wraps file-system calls for the toolkit: existence checks that treat null or empty paths as
 * absent, directory listings sorted by a cached key delegate, stream and writer creation, and
 * unique file naming. The listing methods return null rather than an empty array when the path is
 * empty or the directory is missing, so callers must check for null. A static counter, advanced
 * atomically, is the only state shared between calls and keeps names from CreateUniqueFile
 * distinct within the process.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;

internal static partial class FileUtil
{
	/// <summary>
	/// Shared by all threads and changed only through Interlocked.Increment, so concurrent callers
	/// each get a different suffix, starting at 1.
	/// </summary>
	private static int uniqueFileCounter;

	public static string GetUserDataDirectory()
	{
		string text = Environment.GetEnvironmentVariable(StringTable.GetString(-1702955189));
		// A missing environment variable yields an empty string rather than null.
		if (text == null)
		{
			return string.Empty;
		}
		return Path.Combine(text, StringTable.GetString(-1703008407));
	}

	public static bool FileExists(string path)
	{
		// Null or empty paths count as missing instead of reaching FileInfo, which throws on them.
		if (!string.IsNullOrEmpty(path))
		{
			return new FileInfo(path).Exists;
		}
		return false;
	}

	public static bool DirectoryExists(string path)
	{
		if (!string.IsNullOrEmpty(path))
		{
			return new DirectoryInfo(path).Exists;
		}
		return false;
	}

	public static string[] ListFilePaths(string path, bool recursive)
	{
		if (!string.IsNullOrEmpty(path))
		{
			DirectoryInfo directoryInfo = new DirectoryInfo(path);
			if (directoryInfo.Exists)
			{
				FileInfo[] files = directoryInfo.GetFiles(StringTable.GetString(-1702955194), (!recursive) ? SearchOption.TopDirectoryOnly : SearchOption.AllDirectories);
				// The sort-key delegate is built once from the shared SortKeyCache instance and
				// reused on later calls.
				if (SortKeyCache.OrderByKey == null)
				{
					SortKeyCache.OrderByKey = SortKeyCache.Instance.GetSortKey;
				}
				// Sorting happens before the full paths are copied out, so the result follows the
				// cache's key rather than the order GetFiles returned.
				FileInfo[] source = files.OrderBy(SortKeyCache.OrderByKey).ToArray();
				string[] array = new string[source.Length];
				for (int i = 0; i < source.Length; i++)
				{
					array[i] = source[i].FullName;
				}
				return array;
			}
		}
		return null;
	}

	public static FileInfo[] GetFilesMatching(string path, IFileFilter filter)
	{
		return GetFilesMatching(path, false, filter);
	}

	public static FileInfo[] GetFilesMatching(string path, bool recursive, IFileFilter filter)
	{
		if (!string.IsNullOrEmpty(path))
		{
			DirectoryInfo directoryInfo = new DirectoryInfo(path);
			if (directoryInfo.Exists)
			{
				FileInfo[] files = directoryInfo.GetFiles(StringTable.GetString(-1702955194), (!recursive) ? SearchOption.TopDirectoryOnly : SearchOption.AllDirectories);
				if (SortKeyCache.OrderByKeyAlt == null)
				{
					SortKeyCache.OrderByKeyAlt = SortKeyCache.Instance.GetSortKeyAlt;
				}
				FileInfo[] sourceArray = files.OrderBy(SortKeyCache.OrderByKeyAlt).ToArray();
				List<FileInfo> list = new List<FileInfo>();
				FileInfo[] array = sourceArray;
				foreach (FileInfo fileInfo in array)
				{
					if (filter.Matches(fileInfo))
					{
						list.Add(fileInfo);
					}
				}
				return list.ToArray();
			}
		}
		return null;
	}

	public static StreamWriter CreateWriter(Stream stream, string encodingName)
	{
		return new EncodedStreamWriter(stream, EncodingFactory.GetEncoding(encodingName));
	}

	public static Stream CreateFileStream(string path)
	{
		return new FileStream(path, FileMode.Create);
	}

	public static FileInfo CreateUniqueFile(string path)
	{
		if (DirectoryExists(path))
		{
			// When path is a directory, a new name is formed inside it from a fixed prefix and the
			// next counter value; otherwise path itself is taken as the file. Nothing is created
			// on disk here.
			return new FileInfo(path + Path.DirectorySeparatorChar + StringTable.GetString(-1702955172) + Interlocked.Increment(ref uniqueFileCounter));
		}
		return new FileInfo(path);
	}

	public static FileStream CreateStream(FileInfo file)
	{
		return file.Open(FileMode.Create);
	}

	public static FileStream OpenRead(string path)
	{
		return new FileStream(path, FileMode.Open, FileAccess.Read);
	}

	public static FileStream OpenExisting(FileInfo file)
	{
		return file.Open(FileMode.Open);
	}

	public static Stream Passthrough(Stream stream)
	{
		return stream;
	}

	public static void EnsureDirectory(string path)
	{
		Directory.CreateDirectory(path);
	}

	public static string GetParentDirectory(string path)
	{
		return Directory.GetParent(path).FullName;
	}

	public static string GetParentDirectoryUri(FileInfo file)
	{
		if (file == null)
		{
			return string.Empty;
		}
		// Gives the parent folder as an absolute URI with a trailing separator, so a file name can
		// be appended directly.
		return new Uri(Directory.GetParent(file.FullName).FullName).AbsoluteUri + Path.DirectorySeparatorChar;
	}

	public static string GetBaseDirectory()
	{
		return AppDomain.CurrentDomain.BaseDirectory;
	}

	public static bool TryDelete(FileInfo file)
	{
		// Any failure during delete is reported as false instead of thrown.
		try
		{
			file.Delete();
			return true;
		}
		catch (Exception)
		{
			return false;
		}
	}

	public static string ResolveUri(Uri baseUri)
	{
		return new Uri(baseUri, StringTable.GetString(-1703252805)).ToString();
	}

	[Serializable]
	private sealed partial class SortKeyCache
	{
		public static Func<FileInfo, string> OrderByKey;

		public static Func<FileInfo, string> OrderByKeyAlt;

		public static readonly SortKeyCache Instance = new SortKeyCache();
	}

	public interface IFileFilter
	{
		bool Matches(FileInfo file);
	}
}
