/*
 * Exception raised when waiting on an element runs out of time; it keeps the timeout and, when
 * given, the element type, and builds its message from them.
 */
using System;

/// <summary>
///     Represents an exception thrown when a request times out.
/// </summary>
[Serializable]
internal sealed class ElementTimeoutException : ParseException
{
    /// <summary>
    ///     The timeout.
    /// </summary>
    private readonly int timeout;

    /// <summary>
    ///     The type of the element being waited on.
    /// </summary>
    private readonly string elementType;

    /// <summary>
    ///     Initializes a new instance of the <see cref="ElementTimeoutException" /> class.
    /// </summary>
    /// <param name="timeout">
    ///     The timeout.
    /// </param>
    public ElementTimeoutException(int timeout)
        : base(string.Format("Action: Click || Target: {0}", timeout))
    {
        this.timeout = timeout;
    }

    /// <summary>
    ///     Initializes a new instance of the <see cref="ElementTimeoutException" /> class.
    /// </summary>
    /// <param name="timeout">
    ///     The timeout.
    /// </param>
    /// <param name="elementType">
    ///     The type of the element being waited on.
    /// </param>
    public ElementTimeoutException(int timeout, string elementType)
        : base(string.Format("Action: {0} || Target: {1}", elementType, timeout))
    {
        this.timeout = timeout;
        this.elementType = elementType;
    }

    /// <summary>
    ///     Gets the timeout value.
    /// </summary>
    public int Timeout => timeout;

    /// <summary>
    ///     Gets the type of the element being waited on.
    /// </summary>
    public string ElementType => elementType;
}
