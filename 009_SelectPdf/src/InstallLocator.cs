/*
 * Maps an operating system and a release channel to the folder names and path pieces where a
 * browser build is expected, and fetches the current version for a channel. GetChannelFolderNames
 * is the entry point for installed copies. On Windows it goes through GetWindowsInstallPaths,
 * which spreads one channel-specific suffix across several root folders; macOS and Linux get a
 * single fixed name per channel. GetPlatformName supplies the per-OS token that ComposeBuildPath,
 * GetBuildPathParts and GetPlatformDirectory all build on, so a new Platform2 value must be
 * handled there first or every path builder throws. Every literal segment comes from
 * StringResolver.Decode.
 */
using System;
using System.Linq;
using System.IO;
using System.Collections.Generic;
using System.Threading.Tasks;

internal static partial class InstallLocator
{
    public static string DefaultBuildId
    {
        // Decoded again on every read; nothing is cached.
        get { return StringResolver.Decode(-75671533); }
    }

    internal static async Task<string> GetVersionAsync(ReleaseChannel channel)
    {
        // ConfigureAwait(false) lets the continuation resume without returning to a captured UI
        // context; only the Version of the update info is kept.
        var info = await GetUpdateInfoAsync(channel).ConfigureAwait(false);
        return info.Version;
    }

    internal static string ComposeBuildPath(Platform2 platform, string chrome, string config = null)
    {
        // A null config falls back to a decoded default prefix. The same decoded separator goes
        // between the prefix and the first part and between every later part, giving prefix,
        // separator, chrome, separator, platform name, separator, then the wrapped platform name.
        return (config ?? StringResolver.Decode(-75671516)) + StringResolver.Decode(-75671065) + string.Join(StringResolver.Decode(-75671065),
                GetBuildPathParts(platform, chrome));
    }

    internal static string GetPlatformDirectory(Platform2 osType, string buildId)
    {
        string str;

        // Each Arm or 64-bit variant shares a branch with its sibling. Only macOS and Windows put
        // the platform name into the first segment; Linux uses two fixed segments. Path.Combine
        // joins segments with the separator of the OS this runs on, whatever osType is.
        switch (osType)
        {
            case Platform2.MacOS:
            case Platform2.MacOSArm64:
                str = Path.Combine(StringResolver.Decode(-75671041) + GetPlatformName(osType), StringResolver.Decode(-75671159), StringResolver.Decode(-75671123), StringResolver.Decode(-75671108), StringResolver.Decode(-75671224));
                break;
            case Platform2.Linux:
            case Platform2.LinuxArm64:
                str = Path.Combine(StringResolver.Decode(-75671192), StringResolver.Decode(-75671171));
                break;
            case Platform2.Win32:
            case Platform2.Win64:
                str = Path.Combine(StringResolver.Decode(-75671041) + GetPlatformName(osType), StringResolver.Decode(-75671282));
                break;
            default:
                // Any other Platform2 value is rejected with an ArgumentException, while the
                // sibling methods throw ParseException.
                throw new ArgumentException(StringResolver.Decode(-75671265), StringResolver.Decode(-75671258));
        }

        return str;
    }

    internal static string[] GetChannelFolderNames(Platform2 osType, ReleaseChannel channel)
    {
        // Every branch returns an array, so callers can probe candidates in one loop whatever the
        // OS; only Windows can yield more than one.
        switch (osType)
        {
            case Platform2.Win32:
            case Platform2.Win64:
                return GetWindowsInstallPaths(channel);
            case Platform2.MacOS:
            case Platform2.MacOSArm64:
                switch (channel)
                {
                    case ReleaseChannel.Stable:
                        return new[] {
                            StringResolver.Decode(-75671235)
                        };
                    case ReleaseChannel.Beta:
                        return new[] {
                            StringResolver.Decode(-75671824)
                        };
                    case ReleaseChannel.Canary:
                        return new[] {
                            StringResolver.Decode(-75671987)
                        };
                    case ReleaseChannel.Dev:
                        return new[] {
                            StringResolver.Decode(-75672046)
                        };
                    default:
                        // A channel outside the four handled values is reported through
                        // ParseException, with the value formatted into the message.
                        throw new ParseException(string.Format(StringResolver.Decode(-75671575), channel));
                }
            case Platform2.Linux:
            case Platform2.LinuxArm64:
                switch (channel)
                {
                    case ReleaseChannel.Stable:
                        return new[] {
                            StringResolver.Decode(-75671564)
                        };
                    case ReleaseChannel.Beta:
                        return new[] {
                            StringResolver.Decode(-75671660)
                        };
                    case ReleaseChannel.Canary:
                        return new[] {
                            StringResolver.Decode(-75671735)
                        };
                    case ReleaseChannel.Dev:
                        return new[] {
                            StringResolver.Decode(-75671712)
                        };
                    default:
                        throw new ParseException(string.Format(StringResolver.Decode(-75671575), channel));
                }
            default:
                throw new ParseException(string.Format(StringResolver.Decode(-75671575), osType));
        }
    }

    internal static string GetPlatformName(Platform2 os)
    {
        // Linux and LinuxArm64 map to the same name, whereas each macOS and Windows variant gets
        // its own, so this token cannot tell Arm Linux paths from x64 ones.
        switch (os)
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
            default:
            {
                throw new ParseException(string.Format(StringResolver.Decode(-75672355), os));
            }
        }
    }

    private static string[] GetWindowsInstallPaths(ReleaseChannel channel)
    {
        string suffix;
        // The channel only picks the second of four segments; the other three are the same for all
        // channels, and the last is the same decoded segment GetPlatformDirectory uses for
        // Windows. Building this first means an unknown channel throws before any environment
        // lookup.
        switch (channel)
        {
            case ReleaseChannel.Stable:
                suffix = Path.Combine(StringResolver.Decode(-75672327), StringResolver.Decode(-75672438), StringResolver.Decode(-75672441), StringResolver.Decode(-75671282));
                break;
            case ReleaseChannel.Beta:
                suffix = Path.Combine(StringResolver.Decode(-75672327), StringResolver.Decode(-75672427), StringResolver.Decode(-75672441), StringResolver.Decode(-75671282));
                break;
            case ReleaseChannel.Canary:
                suffix = Path.Combine(StringResolver.Decode(-75672327), StringResolver.Decode(-75672389), StringResolver.Decode(-75672441), StringResolver.Decode(-75671282));
                break;
            case ReleaseChannel.Dev:
                suffix = Path.Combine(StringResolver.Decode(-75672327), StringResolver.Decode(-75672504), StringResolver.Decode(-75672441), StringResolver.Decode(-75671282));
                break;
            default:
                throw new ParseException(string.Format(StringResolver.Decode(-75671575), channel));
        }

        // A set, so roots that resolve to the same folder, such as ProgramFiles and
        // ProgramFilesX86 in some process setups, yield one candidate instead of two.
        var programFilesPaths = new HashSet<string>();

        var programFiles = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);
        // GetFolderPath returns an empty string for a folder that does not exist on this machine;
        // skipping it keeps a candidate from being just the bare suffix.
        if (!string.IsNullOrEmpty(programFiles))
            programFilesPaths.Add(programFiles);

        var programFilesX86 = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86);
        if (!string.IsNullOrEmpty(programFilesX86))
            programFilesPaths.Add(programFilesX86);

        var programFilesW6432 = Environment.GetEnvironmentVariable(StringResolver.Decode(-75672487));
        if (!string.IsNullOrEmpty(programFilesW6432))
            programFilesPaths.Add(programFilesW6432);

        var localAppData = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
        if (!string.IsNullOrEmpty(localAppData))
            programFilesPaths.Add(localAppData);

        // These four roots are added unconditionally, whatever the environment reports.
        programFilesPaths.Add(StringResolver.Decode(-75672468));
        programFilesPaths.Add(StringResolver.Decode(-75672457));
        programFilesPaths.Add(StringResolver.Decode(-75672560));
        programFilesPaths.Add(StringResolver.Decode(-75672517));

        // Every root gets the same suffix. HashSet defines no enumeration order, so callers should
        // not rely on which candidate comes first.
        return programFilesPaths.Select(x => Path.Combine(x, suffix)).ToArray();
    }

    private static string[] GetBuildPathParts(Platform2 osType, string chrome)
    {
        // Three segments: the caller's chrome argument, the platform name, and that name wrapped
        // in the decoded lead used by GetPlatformDirectory and a decoded tail.
        return new string[]{chrome, GetPlatformName(osType), StringResolver.Decode(-75671041) + GetPlatformName(osType) + StringResolver.Decode(-75672124)};
    }
}
