/*
 * Base for a script host tied to a URL. Script calls and evaluations are sent to the realm exposed
 * by World, and console messages reach subscribers through the Console event, raised by
 * OnConsoleMessage. Subclasses supply the connection, the World realm and the initialization step.
 */
using System;
using System.Threading.Tasks;

internal abstract class RealmHost : eyk
{
    public event EventHandler<ConsoleEvent> Console;

    public abstract IConnection Client { get; }

    internal abstract IRemoteSession World { get; }

    public abstract Task InitializeAsync();

    internal RealmHost(string url)
    {
        this.url = url;
    }

    public void AddConsoleHandler(EventHandler<ConsoleEvent> handler)
    {
        this.Console += handler;
    }

    public void RemoveConsoleHandler(EventHandler<ConsoleEvent> handler)
    {
        this.Console -= handler;
    }

    public string Url
    {
        get
        {
            return this.url;
        }
    }

    /// <summary>
    /// The explicit interface member goes through the virtual CreateMainRealm, which returns World
    /// unless a subclass overrides it.
    /// </summary>
    IScriptRealm eyk.MainRealm
    {
        get
        {
            return this.CreateMainRealm();
        }
    }

    /// <summary>
    /// Waits for the call to finish but discards any result.
    /// </summary>
    public async Task CallAsync(string script, object[] args)
    {
        await ((IScriptRealm)this.World).__n77ea81b89750ef0fc45b54fb(script, args).ConfigureAwait(false);
    }

    public async Task<IScriptObject> EvaluateAsync(string script)
    {
        return await ((IScriptRealm)this.World).__n5ea5273b34248f6111b807f0(script).ConfigureAwait(false);
    }

    internal virtual IScriptRealm CreateMainRealm()
    {
        return this.World;
    }

    internal void OnConsoleMessage(ConsoleEvent message)
    {
        // Copies the delegate to a local before the null check, so a handler removed in between
        // cannot lead to a call on null. With no subscribers the message is dropped.
        EventHandler<ConsoleEvent> console = this.Console;
        if (console == null)
        {
            return;
        }
        console(this, message);
    }

    private readonly string url;
}
