/*
 * Collects the settings for a client WebSocket connection: request headers, requested
 * subprotocols, credentials, proxy, client certificates, cookies, keep-alive interval, and buffer
 * sizes with an optional shared buffer. Public setters validate their input and write a private
 * field. Internal getters hand the live collections and the buffer settings to the code that uses
 * them. Once Lock has been called, every setter and AddRequestedSubProtocol throws
 * InvalidOperationException, so all configuration has to happen before locking. Getters never
 * check the lock.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.WebSockets;
using System.Security.Cryptography.X509Certificates;
using System.Threading;

internal sealed class WebSocketClientOptions {
    /// <summary>
    /// Set only by Lock and never cleared, so locking is one-way for the life of this object.
    /// </summary>
    bool isLocked;
    private readonly List<string> requestedSubProtocols;
    private readonly WebHeaderCollection requestHeaders;
    private bool useDefaultCredentials;
    private ICredentials credentials;
    private IWebProxy proxy;
    private X509CertificateCollection clientCertificates;
    private CookieContainer cookies;
    /// <summary>
    /// Null unless SetBufferSizesAndBuffer supplied a segment; SetBufferSizes resets it to null, so
    /// whichever of the two was called last decides whether a shared buffer is used.
    /// </summary>
    private ArraySegment<byte>? buffer;
    private TimeSpan keepAliveInterval = WebSocket.DefaultKeepAliveInterval;
    /// <summary>
    /// Both sizes start at 4096 and change only together, through SetBufferSizes or
    /// SetBufferSizesAndBuffer.
    /// </summary>
    private int receiveBufferSize = 4096;
    private int sendBufferSize = 4096;

    internal WebSocketClientOptions() {
        requestedSubProtocols = new List<string>();
        requestHeaders = new WebHeaderCollection();
    }

    public void SetRequestHeader(string headerName, string headerValue) {
        ThrowIfLocked();
        requestHeaders[headerName] = headerValue;
    }

    /// <summary>
    /// Returns the field itself, so changes made through the result are not blocked by Lock.
    /// </summary>
    internal WebHeaderCollection GetRequestHeaders() {
        return requestHeaders;
    }

    internal List<string> GetRequestedSubProtocols() {
        return requestedSubProtocols;
    }

    public bool GetUseDefaultCredentials() {
        return useDefaultCredentials;
    }

    public void SetUseDefaultCredentials(bool value) {
        ThrowIfLocked();
        useDefaultCredentials = value;
    }

    public ICredentials GetCredentials() {
        return credentials;
    }

    public void SetCredentials(ICredentials value) {
        ThrowIfLocked();
        credentials = value;
    }

    public IWebProxy GetProxy() {
        return proxy;
    }

    public void SetProxy(IWebProxy value) {
        ThrowIfLocked();
        proxy = value;
    }

    /// <summary>
    /// Creates an empty collection on the first call and keeps it. Because no lock check is made
    /// here, the returned collection can still be filled after Lock.
    /// </summary>
    public X509CertificateCollection GetClientCertificates() {
        if (clientCertificates == null) {
            clientCertificates = new X509CertificateCollection();
        }
        return clientCertificates;
    }

    public void SetClientCertificates(X509CertificateCollection value) {
        ThrowIfLocked();
        if (value == null) {
            throw new ArgumentNullException(StringResolver.Decode(-75997983));
        }
        clientCertificates = value;
    }

    public CookieContainer GetCookies() {
        return cookies;
    }

    public void SetCookies(CookieContainer value) {
        ThrowIfLocked();
        cookies = value;
    }

    /// <summary>
    /// Checks the token syntax first, then compares the new value with every protocol already
    /// added, ignoring case. Adding "chat" after "Chat" throws ArgumentException, so the list never
    /// holds two entries that differ only in case.
    /// </summary>
    public void AddRequestedSubProtocol(string subProtocol) {
        ThrowIfLocked();
        WebSocketValidation.ValidateToken(subProtocol);

        foreach (string existingProtocol in requestedSubProtocols) {
            if (String.Equals(existingProtocol, subProtocol, StringComparison.OrdinalIgnoreCase)) {
                throw new ArgumentException(ResourceKeys.FormatMessage(ResourceKeys.DuplicateSubProtocolMessage, new object[] { subProtocol }), StringResolver.Decode(-75997956));
            }
        }

        requestedSubProtocols.Add(subProtocol);
    }

    public TimeSpan GetKeepAliveInterval() {
        return keepAliveInterval;
    }

    /// <summary>
    /// Accepts zero, any positive span and Timeout.InfiniteTimeSpan, which is minus one
    /// millisecond. Any other negative value, such as minus five seconds, throws
    /// ArgumentOutOfRangeException.
    /// </summary>
    public void SetKeepAliveInterval(TimeSpan value) {
        ThrowIfLocked();
        if (value != Timeout.InfiniteTimeSpan && value < TimeSpan.Zero) {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75998069), value, ResourceKeys.FormatMessage(ResourceKeys.ArgumentTooSmallMessage, new object[] { Timeout.InfiniteTimeSpan.ToString() }));
        }
        keepAliveInterval = value;
    }

    internal int GetReceiveBufferSize() {
        return receiveBufferSize;
    }

    internal int GetSendBufferSize() {
        return sendBufferSize;
    }

    internal ArraySegment<byte>? GetBuffer() {
        return buffer;
    }

    /// <summary>
    /// Both sizes must be at least 1. Both are checked before any field changes, so a failing call
    /// leaves the old sizes in place; a successful call also drops any shared segment set earlier.
    /// </summary>
    public void SetBufferSizes(int receiveSize, int sendSize) {
        ThrowIfLocked();
        if (receiveSize <= 0) {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75998074), receiveSize, ResourceKeys.FormatMessage(ResourceKeys.ArgumentTooSmallMessage, new object[] { 1 }));
        }
        if (sendSize <= 0) {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75998051), sendSize, ResourceKeys.FormatMessage(ResourceKeys.ArgumentTooSmallMessage, new object[] { 1 }));
        }
        receiveBufferSize = receiveSize;
        sendBufferSize = sendSize;
        buffer = null;
    }

    /// <summary>
    /// Applies the same size checks as SetBufferSizes, then validates the segment and requires it
    /// to be non-empty. The segment is stored as given, and its Count is not compared with either
    /// size here.
    /// </summary>
    public void SetBufferSizesAndBuffer(int receiveSize, int sendSize, ArraySegment<byte> sharedBuffer) {
        ThrowIfLocked();
        if (receiveSize <= 0) {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75998040), receiveSize, ResourceKeys.FormatMessage(ResourceKeys.ArgumentTooSmallMessage, new object[] { 1 }));
        }
        if (sendSize <= 0) {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75998041), sendSize, ResourceKeys.FormatMessage(ResourceKeys.ArgumentTooSmallMessage, new object[] { 1 }));
        }
        WebSocketValidation.ValidateSegment(sharedBuffer, StringResolver.Decode(-75998030));
        if (sharedBuffer.Count == 0) {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75998129));
        }
        receiveBufferSize = receiveSize;
        sendBufferSize = sendSize;
        buffer = sharedBuffer;
    }

    internal void Lock() {
        isLocked = true;
    }

    void ThrowIfLocked() {
        if (isLocked) {
            throw new InvalidOperationException(ResourceKeys.AlreadyStartedMessage);
        }
    }
}
