/*
 * Works out where a native component lives for each supported platform. It gives a platform name
 * for downloads, a folder name that depends on the revision, an install path, and a joined
 * download location. GetPathParts builds the three pieces that FormatArguments joins under a base
 * location. GetLibraryPathAsync builds its request from the platform name alone. Any platform
 * outside Linux, macOS and Windows and their variants throws.
 */
using System;
using System.IO;
using System.Threading.Tasks;

internal sealed class NativeLibraryPaths
{
	/// <summary>
	/// The request is a resolved prefix, then the platform name, then a resolved suffix. The task
	/// completes with whatever HttpFetcher returns as JSON.
	/// </summary>
	internal static Task<string> GetLibraryPathAsync(Platform2 platform)
	{
		string text = StringResolver.Decode(-75672213);
		Platform2 platform2 = platform;
		return HttpFetcher.FetchJsonAsync(text + NativeLibraryPaths.GetPlatformName(platform2) + StringResolver.Decode(-75672280));
	}

	/// <summary>
	/// A null baseAddress is replaced by a resolved default. The result is base + S + name + S +
	/// revision + S + folder-and-suffix, where S is one resolved separator string.
	/// </summary>
	internal static string FormatArguments(Platform2 platform, string revision, string baseAddress)
	{
		object obj = baseAddress;
		if (obj == null)
		{
			obj = StringResolver.Decode(-75672257);
		}
		object obj2 = obj;
		string result = StringResolver.Decode(-75671065);
		string value = StringResolver.Decode(-75671065);
		Platform2 platform2 = platform;
		return string.Concat(new object[3]
		{
			obj2,
			result,
			string.Join(value, NativeLibraryPaths.GetPathParts(platform2, revision))
		});
	}

	/// <summary>
	/// Both architectures of each operating system share one install path. The macOS path has five
	/// segments, while Linux and Windows have two.
	/// </summary>
	internal static string GetInstallPath(Platform2 platform, string revision)
	{
		switch (platform)
		{
		case Platform2.MacOS:
		case Platform2.MacOSArm64:
			return Path.Combine(StringResolver.Decode(-75672833), StringResolver.Decode(-75672948), StringResolver.Decode(-75671123), StringResolver.Decode(-75671108), StringResolver.Decode(-75672941));
		case Platform2.Linux:
		case Platform2.LinuxArm64:
			return Path.Combine(StringResolver.Decode(-75672926), StringResolver.Decode(-75671171));
		case Platform2.Win32:
		case Platform2.Win64:
			return Path.Combine(StringResolver.Decode(-75672911), StringResolver.Decode(-75671282));
		// Unknown platforms raise ArgumentException here, but ParseException in GetFolderName and
		// GetPlatformName.
		default:
			throw new ArgumentException(StringResolver.Decode(-75671265), StringResolver.Decode(-75673018));
		}
	}

	private static string[] GetPathParts(Platform2 platform, string revision)
	{
		// The order is fixed: platform name, revision, then the folder name with a resolved suffix
		// appended.
		return new string[3]
		{
			NativeLibraryPaths.GetPlatformName(platform),
			revision,
			NativeLibraryPaths.GetFolderName(platform, revision) + StringResolver.Decode(-75672124)
		};
	}

	private static string GetFolderName(Platform2 platform, string revision)
	{
		if (platform == Platform2.Linux || platform == Platform2.LinuxArm64)
		{
			// The Linux and macOS folder names are the same strings used as the first segment of
			// their install paths.
			return StringResolver.Decode(-75672926);
		}
		if (platform == Platform2.MacOS || platform == Platform2.MacOSArm64)
		{
			return StringResolver.Decode(-75672833);
		}
		if (platform == Platform2.Win32 || platform == Platform2.Win64)
		{
			// Only a whole-number revision above 591479 takes the first Windows folder name. For
			// example, "591480" selects it, while "591479", "abc" or null fall through to the
			// other, since TryParse fails on the last two.
			if (int.TryParse(revision, out var result) && result > 591479)
			{
				return StringResolver.Decode(-75672911);
			}
			return StringResolver.Decode(-75672995);
		}
		throw new ParseException(string.Format(StringResolver.Decode(-75672355), platform));
	}

	private static string GetPlatformName(Platform2 platform)
	{
		// Both Linux architectures share one name, while macOS, macOS on Arm64, Win32 and Win64
		// each get their own.
		if (platform == Platform2.Linux || platform == Platform2.LinuxArm64)
		{
			return StringResolver.Decode(-75672992);
		}
		if (platform == Platform2.MacOSArm64)
		{
			return StringResolver.Decode(-75672976);
		}
		if (platform == Platform2.MacOS)
		{
			return StringResolver.Decode(-75673086);
		}
		if (platform == Platform2.Win32)
		{
			return StringResolver.Decode(-75673064);
		}
		if (platform == Platform2.Win64)
		{
			return StringResolver.Decode(-75673066);
		}
		throw new ParseException(string.Format(StringResolver.Decode(-75672355), platform));
	}
}
