/*
 * Builds paths for the bundled browser from a platform value. Linux and LinuxArm64 share one
 * folder name, and each other platform has its own. BuildCommand joins a prefix, the given folder,
 * the platform folder and a name derived from that folder, using one separator. GetLibraryPath
 * returns a relative path whose form depends on the operating-system family. An unknown platform
 * throws ArgumentException in GetLibraryPath and ParseException in GetPlatformFolder.
 */
using System;
using System.IO;

internal static class NativeLibraryPaths2
{
    /// <summary>
    /// A null prefix is replaced by a default before joining. The prefix, then each of the three
    /// parts, are joined with the same separator.
    /// </summary>
    internal static string BuildCommand(Platform2 platform, string folder, string prefix)
    {
        if (prefix == null)
        {
            prefix = StringResolver.Decode(-75671516);
        }
        return prefix + StringResolver.Decode(-75671065) + string.Join(StringResolver.Decode(-75671065), NativeLibraryPaths2.GetPathParts(platform, folder));
    }

    internal static string GetLibraryPath(Platform2 platform, string folder)
    {
        switch (platform)
        {
            // Both Mac variants use the same path form but insert their own platform folder name.
            case Platform2.MacOS:
            case Platform2.MacOSArm64:
                return Path.Combine(StringResolver.Decode(-75672109) + NativeLibraryPaths2.GetPlatformFolder(platform), StringResolver.Decode(-75672068));

            case Platform2.Linux:
            case Platform2.LinuxArm64:
                // Unlike the Mac and Windows cases, the Linux path does not include the platform
                // folder name.
                return Path.Combine(StringResolver.Decode(-75672168), StringResolver.Decode(-75672068));

            case Platform2.Win32:
            case Platform2.Win64:
                return Path.Combine(StringResolver.Decode(-75672109) + NativeLibraryPaths2.GetPlatformFolder(platform), StringResolver.Decode(-75672132));

            default:
                throw new ArgumentException(StringResolver.Decode(-75671265), StringResolver.Decode(-75672228));
        }
    }

    /// <summary>
    /// Three parts, in this order: the caller's folder, the platform folder, and a name built from
    /// the platform folder.
    /// </summary>
    private static string[] GetPathParts(Platform2 platform, string folder)
    {
        return new string[]
        {
            folder,
            NativeLibraryPaths2.GetPlatformFolder(platform),
            StringResolver.Decode(-75672109) + NativeLibraryPaths2.GetPlatformFolder(platform) + StringResolver.Decode(-75672124)
        };
    }

    private static string GetPlatformFolder(Platform2 platform)
    {
        switch (platform)
        {
            case Platform2.Linux:
            case Platform2.LinuxArm64:
                return StringResolver.Decode(-75671783);

            case Platform2.MacOSArm64:
                return StringResolver.Decode(-75671765);

            case Platform2.MacOS:
                return StringResolver.Decode(-75671749);

            case Platform2.Win32:
                return StringResolver.Decode(-75671755);

            case Platform2.Win64:
                return StringResolver.Decode(-75672383);
        }
        // Reached only for a platform value not listed above. The platform value is included in
        // the message.
        throw new ParseException(string.Format(StringResolver.Decode(-75672355), platform));
    }
}
