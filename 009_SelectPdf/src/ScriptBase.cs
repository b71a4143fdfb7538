/*
 * Provides the shared behaviour for handles to script values that live in a page realm. Subclasses
 * supply the realm, value retrieval and disposal. This base builds every query by evaluating a
 * script in that realm with the handle itself passed ahead of the caller's arguments. Call runs a
 * query and then awaits the resulting handle's value as JSON, and LoadAllAsync fetches each named
 * property in turn. Clone does not copy anything: it sets a moved mark that subclasses read and
 * clear through ConsumeMoved.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.Json;
using System.Threading.Tasks;

internal abstract partial class ScriptBase : IScriptObject, IAsyncDisposable
{
    /// <summary>
    /// Only Clone sets this flag and only ConsumeMoved reads and clears it.
    /// </summary>
    bool _moved;
    private bool disposed;
    private Func<Task> disposeAction;
    /// <remarks>
    ///   <para>The realm where this value has been retrieved from.</para>
    /// </remarks>
    internal abstract IScriptRealm Realm { get; }
    public abstract Task<T> AwaitValueAsync<T>();
    public abstract ValueTask DisposeAsync();
    /// <summary>
    /// <para>Whether the instance has been disposed or not.</para>
    /// </summary>
    public bool Disposed { get => disposed; protected set => disposed = value; }
    /// <summary>
    /// A custom function that should be invoked when <see cref="Disposed" />
    /// turns <c>true</c>.
    /// </summary>
    internal Func<Task> DisposeAction { get => disposeAction; set => disposeAction = value; }
    /// <summary>
    /// This is null when the realm's environment is not a ScriptFrame, because the as operator
    /// yields null instead of throwing.
    /// </summary>
    internal ScriptFrame Frame => Realm.Environment as ScriptFrame;

    /// <inheritdoc/>
    public virtual Task<IScriptObject> RunAsync(string name)
        => Query(StringResolver.Decode(-75637423), name);

    /// <inheritdoc/>
    public virtual async Task<Dictionary<string, IScriptObject>> LoadAllAsync()
    {
        var names = await GetPropertyNamesAsync().ConfigureAwait(continueOnCapturedContext: false);
        var properties = new Dictionary<string, IScriptObject>();
        // Properties are fetched one at a time, each awaited before the next, and a name that
        // appears twice overwrites its earlier entry.
        foreach (var name in names)
        {
            IScriptObject property = await GetPropertyAsync(name).ConfigureAwait(continueOnCapturedContext: false);
            properties[name] = property;
        }

        return properties;
    }

    /// <inheritdoc/>
    public async Task<object> AwaitValueAsync()
        => await AwaitValueAsync<object>().ConfigureAwait(continueOnCapturedContext: false);


    /// <inheritdoc/>
    public IScriptObject Clone()
    {
        // Clone returns this same instance, so both references share one underlying value; the
        // mark is read back through ConsumeMoved.
        _moved = true;
        return this;
    }


    /// <inheritdoc/>
    public Task<IScriptObject> Query(string script, params object[] args) => Realm.EvaluateAsync(
        script,
        new object[] { this }.Concat(args).ToArray());

    /// <inheritdoc/>
    public async Task<JsonElement?> Call(string script, params object[] args)
    {
        // Query puts this handle in front of args before evaluating, so the script receives the
        // handle as its first argument.
        var handle = await Query(script, args).ConfigureAwait(continueOnCapturedContext: false);
        return await handle.AwaitValueAsync<JsonElement?>().ConfigureAwait(continueOnCapturedContext: false);
    }

    /// <summary>
    /// Clears the moved mark and tells whether it was set.
    /// </summary>
    protected bool ConsumeMoved()
    {
        if (_moved)
        {
            _moved = false;
            return true;
        }

        return false;
    }
}
