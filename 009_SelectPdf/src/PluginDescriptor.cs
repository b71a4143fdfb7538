/*
 * Describes a plugin by identity fields fixed once at construction, and leaves to subclasses the
 * asynchronous work of listing plugins, listing dependencies and installing one.
 */
using System.Collections.Generic;
using System.Threading.Tasks;

internal abstract class PluginDescriptor
{
    public string Id { get; }
    public string Version { get; }
    public string Name { get; }
    public string Path { get; }
    public bool Enabled { get; }

    protected PluginDescriptor(string id, string version, string name, string path, bool enabled)
    {
        Id = id;
        Version = version;
        Name = name;
        Path = path;
        Enabled = enabled;
    }

    /// <summary>
    /// Subclasses supply these; the base class keeps no state beyond the five fields.
    /// </summary>
    public abstract Task<IReadOnlyList<RealmHost>> GetPluginsAsync();
    public abstract Task<IReadOnlyList<PageInfo>> GetDependenciesAsync();
    public abstract Task InstallPluginAsync(PageInfo page);
}
