/*
 * Holds the settings for a secure connection, each in a private field with a getter and a setter
 * of the same name. Every setter is internal, so code outside the assembly can read the public
 * values but not change them, and no setter checks or copies what it stores. The certificate
 * collection and the handler list are created on first read, so their getters never return null.
 * Callers add items to the returned object itself, which changes the stored state directly.
 */
using System.Collections.Generic;
using System.Security.Cryptography.X509Certificates;

public sealed class SecureConnectionOptions
{
    private ProtocolHandler handler;
    private bool enabled;
    private bool verbose;
    private bool compressed;
    private bool retry;
    private bool keepAlive;
    private bool secure;
    private ParserState policy;
    private Certificate2 logger;
    private HashAlgorithmKind serializer;
    private string endpoint;
    private TransportLayer transport;
    /// <summary>
    /// Null until set or until Certificates() first reads it.
    /// </summary>
    private X509Certificate2Collection certificates;
    private CertificateInfo proxy;
    /// <summary>
    /// Null until set or until Handlers() first reads it.
    /// </summary>
    private List<MessageHandler> handlers;
    private string host;
    public string Host()
    {
        var a = this;
        return a.host;
    }
    internal void Host(string a)
    {
        host = a;
    }
    public ProtocolHandler Handler()
    {
        var a = this;
        return a.handler;
    }
    internal void Handler(ProtocolHandler a)
    {
        handler = a;
    }
    public ParserState Policy()
    {
        var a = this;
        return a.policy;
    }
    internal void Policy(ParserState a)
    {
        policy = a;
    }
    public bool Enabled()
    {
        var a = this;
        return a.enabled;
    }
    internal void Enabled(bool a)
    {
        enabled = a;
    }
    public bool Verbose()
    {
        var a = this;
        return a.verbose;
    }
    internal void Verbose(bool a)
    {
        verbose = a;
    }
    /// <summary>
    /// Compressed, Retry, KeepAlive and Transport have internal getters, so unlike the other
    /// settings they can't be read outside the assembly.
    /// </summary>
    internal bool Compressed()
    {
        var a = this;
        return a.compressed;
    }
    internal void Compressed(bool a)
    {
        compressed = a;
    }
    internal bool Retry()
    {
        var a = this;
        return a.retry;
    }
    internal void Retry(bool a)
    {
        retry = a;
    }
    internal bool KeepAlive()
    {
        var a = this;
        return a.keepAlive;
    }
    internal void KeepAlive(bool a)
    {
        keepAlive = a;
    }
    public bool Secure()
    {
        var a = this;
        return a.secure;
    }
    internal void Secure(bool a)
    {
        secure = a;
    }
    public Certificate2 Logger()
    {
        var a = this;
        return a.logger;
    }
    internal void Logger(Certificate2 a)
    {
        logger = a;
    }
    public string Endpoint()
    {
        var a = this;
        return a.endpoint;
    }
    internal void Endpoint(string a)
    {
        endpoint = a;
    }
    public HashAlgorithmKind Serializer()
    {
        var a = this;
        return a.serializer;
    }
    internal void Serializer(HashAlgorithmKind a)
    {
        serializer = a;
    }
    internal TransportLayer Transport()
    {
        var a = this;
        return a.transport;
    }
    internal void Transport(TransportLayer a)
    {
        transport = a;
    }
    public X509Certificate2Collection Certificates()
    {
        // Created on demand so callers can add certificates straight into the returned collection;
        // setting null makes the next read create a new empty one.
        if (certificates == null)
        {
            certificates = new X509Certificate2Collection();
        }
        return certificates;
    }
    /// <summary>
    /// Replaces the stored collection, so a collection obtained earlier no longer affects these
    /// options.
    /// </summary>
    internal void Certificates(X509Certificate2Collection a)
    {
        certificates = a;
    }
    public CertificateInfo Proxy()
    {
        var a = this;
        return a.proxy;
    }
    internal void Proxy(CertificateInfo a)
    {
        proxy = a;
    }
    public List<MessageHandler> Handlers()
    {
        // Created on demand, as with the certificates, so a handler added to the returned list is
        // kept in these options.
        if (handlers == null)
        {
            handlers = new List<MessageHandler>();
        }
        return handlers;
    }
    internal void Handlers(List<MessageHandler> a)
    {
        handlers = a;
    }
}
