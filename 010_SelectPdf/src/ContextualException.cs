/*
 * Defines an internal exception that carries one extra detail object and an optional list of
 * format arguments. Once WithDetails has attached arguments, Message passes the base message and
 * those arguments to a formatter; with no arguments, or an empty list, it returns the base message
 * unchanged.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

/// <summary>
/// Represents an error whose message may be augmented by format arguments.
/// </summary>
internal sealed partial class ContextualException : Exception
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    protected internal readonly object Detail;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private IList<object> details;

    public ContextualException(string message, object detail)
        : this(message)
    {
        Detail = detail;
    }

    public ContextualException(string message, Exception innerException, object detail)
        : this(message, innerException)
    {
        Detail = detail;
    }

    /// <summary>
    /// Gets an error message text which is augmented by format arguments.
    /// </summary>
    public override string Message
    {
        get
        {
            if (details == null || details.Count == 0)
            {
                return base.Message;
            }
            return MessageFormatter.abzr(base.Message, GetDetails());
        }
    }

    /// <summary>
    /// Adds an array of format arguments.
    /// </summary>
    public ContextualException WithDetails(object[] arguments)
    {
        // Each call replaces any earlier argument list instead of appending to it, and returning
        // this lets the call be chained onto the constructor.
        details = new List<object>();
        Extensions.AddRange(details, arguments);
        return this;
    }

    /// <summary>
    /// Retrieves the format arguments that belong to this error.
    /// </summary>
    protected internal object[] GetDetails()
    {
        // Fills a new array from the list; this needs details to be non-null, which holds only
        // after WithDetails has run.
        object[] result = new object[details.Count];
        for (int index = 0; index < details.Count; index++)
        {
            result[index] = details[index];
        }
        return result;
    }
}
