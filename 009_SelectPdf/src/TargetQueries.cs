/*
 * Filters the browser connection's targets down to those whose URL starts with a fixed prefix
 * followed by this descriptor's Id, and turns the matches into page or worker objects. Both
 * listing methods take a fresh target array from the connection on every call and await each
 * target in turn, so results keep the target order. The third method sends a request naming this
 * Id and a page's tab id over the same connection.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

/// <summary>Client-server links to the browser instance.</summary>
internal sealed class TargetQueries : PluginDescriptor
{
    /// <summary>Constructor.</summary>
    internal TargetQueries(string id, string name, string description, string path, bool enabled, BrowserConnection browser) : base(id, name, description, path, enabled)
    {
        // The connection is kept for the object's lifetime and shared by all three methods.
        _browser = browser;
    }

    /// <summary>Get information about browser tabs.</summary>
    public override async Task<IReadOnlyList<PageInfo>> GetDependenciesAsync()
    {
        TargetEntry[] targets = _browser.__n6f04b032c2341a418d9bba83();
        List<PageInfo> pages = new List<PageInfo>();
        for (int index = 0; index < targets.Length; index++)
        {
            TargetEntry target = targets[index];
            string url = target.Url;
            // Page and background-page targets qualify; the ordinal comparison makes the prefix
            // match case-sensitive, so a URL differing only in letter case is skipped.
            if ((target.Type == TargetKind.Page || target.Type == TargetKind.BackgroundPage) && url.StartsWith(StringResolver.Decode(-75664285) + Id, StringComparison.Ordinal))
            {
                // Any exception while fetching a page is swallowed, so a target that disappears
                // during the loop drops out of the list instead of failing the whole call.
                try
                {
                    PageInfo page = await target.__ncdb2697ac0d2ce734ca36ea3().ConfigureAwait(false);
                    if (page != null)
                    {
                        pages.Add(page);
                    }
                }
                catch
                {
                    // Connection has been already closed.
                }
            }
        }

        return pages;
    }

    /// <summary>Get information about service workers.</summary>
    public override async Task<IReadOnlyList<RealmHost>> GetPluginsAsync()
    {
        TargetEntry[] targets = _browser.__n6f04b032c2341a418d9bba83();
        List<RealmHost> workers = new List<RealmHost>();
        for (int index = 0; index < targets.Length; index++)
        {
            TargetEntry target = targets[index];
            string url = target.Url;
            if ((target.Type == TargetKind.ServiceWorker) && url.StartsWith(StringResolver.Decode(-75664285) + Id, StringComparison.Ordinal))
            {
                // Null workers are skipped; an exception from this await is not caught here and
                // reaches the caller of GetPluginsAsync.
                RealmHost worker = await target.__n395baf20fe01fb3fcb8d1323().ConfigureAwait(false);
                if (worker != null)
                {
                    workers.Add(worker);
                }
            }
        }

        return workers;
    }

    /// <summary>Releases the target.</summary>
    public override async Task InstallPluginAsync(PageInfo page)
    {
        // The double cast through object compiles for any PageInfo but throws InvalidCastException
        // at run time unless page really is a PageHandle.
        PageHandle handle = (PageHandle)(object)page;
        TargetRequest request = new TargetRequest {Id = Id, TargetId = handle.TabId};
        await _browser.Connection.__n760200659df085811df77693(StringResolver.Decode(-75664375), (object)request, true, (TimeoutSettings)null).ConfigureAwait(false);
    }

    /// <summary>Browser owner.</summary>
    private readonly BrowserConnection _browser;
}
