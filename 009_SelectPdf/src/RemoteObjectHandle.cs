/*
 * Wraps a reference to an object that lives in a remote script realm and turns it into local
 * values, child handles or a release request. Every remote call goes through the connection
 * reached via the realm's environment, so the realm must be set before anything else runs.
 * AwaitValueAsync and DisposeAsync both stop early once the handle is disposed or ConsumeMoved
 * reports true. LoadAllAsync runs a script function on the object to list its own property names
 * and fetches each named property as a handle in this realm. DisposeAsync runs the optional
 * dispose action first and then releases the remote object.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.Json;
using System.Threading.Tasks;
using Microsoft.Extensions.Logging;

/// <summary>
///     Represents a handle to a remote object.
/// </summary>
internal sealed class RemoteObjectHandle : ScriptBase, IRemoteObject, IScriptObject, IAsyncDisposable
{
    private readonly RemoteObjectInfo remoteObject;
    private readonly IScriptRealm realm;
    private readonly ILogger logger;

    /// <summary>
    ///     Initializes a new instance of the <see cref="RemoteObjectHandle" /> class.
    /// </summary>
    /// <param name="realm">
    ///     the <see cref="IRemoteSession" /> to which this handle belongs
    /// </param>
    /// <param name="remoteObject">
    ///     the remote object.
    /// </param>
    internal RemoteObjectHandle(IRemoteSession realm, RemoteObjectInfo remoteObject)
    {
        // The realm is assigned first because the logger line below reaches the connection through
        // Client, which reads Realm.Environment.
        this.realm = realm;
        this.remoteObject = remoteObject;
        logger = Client.LoggerFactory.CreateLogger(GetType());
    }

    /// <summary>
    ///     Gets the remote object.
    /// </summary>
    public RemoteObjectInfo RemoteObject => remoteObject;

    /// <summary>
    ///     Gets the object Id.
    /// </summary>
    internal string Id => RemoteObject.ObjectId;

    /// <inheritdoc/>
    internal override IScriptRealm Realm => realm;

    /// <summary>
    ///     Gets the logger for this class.
    /// </summary>
    private ILogger Logger => logger;

    /// <summary>
    ///     Gets the <see cref="IConnection" />.
    /// </summary>
    private IConnection Client => Realm.Environment.Client;

    /// <inheritdoc/>
    public override async Task<T> AwaitValueAsync<T>()
    {
        // Disposed is tested first, so ConsumeMoved is only called for a handle that is still
        // live.
        if (Disposed || ConsumeMoved())
        {
            return default(T);
        }

        var result = await RemoteObject
            .ConvertByValueAsync<T>(Client, Logger)
            .ConfigureAwait(false);

        return result;
    }

    /// <inheritdoc/>
    public override async Task<Dictionary<string, IScriptObject>> LoadAllAsync()
    {
        // The script collects only the object's own properties, pairing each name with the string
        // typeof gives for its value.
        const string functionDeclaration = @"function() {
    let properties = new Array();
    let prop;

    for (prop in this) {
        if (this.hasOwnProperty(prop)) {
            properties[prop] = typeof this[prop];
        }
    }

    return properties;
}";

        var obj = await CallFunctionOn<Dictionary<string, string>>(functionDeclaration)
            .ConfigureAwait(false);
        var results = new Dictionary<string, IScriptObject>();

        // A null reply yields an empty dictionary rather than null, so callers can always
        // enumerate the result.
        if (obj == null)
        {
            return results;
        }

        foreach (var item in obj)
        {
            results.Add(
                item.Key,
                await RunAsync(item.Key).ConfigureAwait(false));
        }

        return results;
    }

    /// <inheritdoc/>
    public override async ValueTask DisposeAsync()
    {
        if (Disposed || ConsumeMoved())
        {
            return;
        }

        // The flag is set before any await, so a second call made while this one is still
        // releasing returns at the check above and does not release twice.
        Disposed = true;

        // The optional dispose action runs before the remote release, while the remote object
        // still exists.
        if (DisposeAction != null)
        {
            await DisposeAction().ConfigureAwait(false);
        }

        await RemoteValueHelper.ReleaseObjectAsync(Client, RemoteObject, Logger)
            .ConfigureAwait(false);

        GC.SuppressFinalize(this);
    }

    /// <inheritdoc/>
    public override string ToString()
    {
        // A null ObjectId means the value is held inline, so the text is the unserializable-value
        // prefix followed by the value itself. Otherwise a handle with Type object and no subtype
        // prints as "JSHandle@object", and the subtype name is used whenever one is set.
        return RemoteObject switch
        {
            { ObjectId: null } =>
                UnserializableValueType +
                RemoteValueHelper.GetValue<object>(RemoteObject, true)?.ToString(),
            _ when RemoteObject.Subtype == default =>
                "JSHandle@" + RemoteObject.Type.ToString()
                    .ToLower(CultureInfo.CurrentCulture),
            _ => "JSHandle@" + RemoteObject.Subtype.ToString()
                .ToLower(CultureInfo.CurrentCulture),
        };
    }
}
