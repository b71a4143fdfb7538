/*
 * ContextEventArgs is event data that carries one ActionTarget. The constructor throws on null, so
 * GetContext never returns null.
 */
using System;
using System.Diagnostics;

sealed class ContextEventArgs : EventArgs
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    ActionTarget _object;
    internal ContextEventArgs(ActionTarget e)
    {
        if (e == null)
            throw new Exception(StringResolver.Decode(-75901179));
        _object = e;
    }

    internal ActionTarget GetContext()
    {
        return _object;
    }
}
