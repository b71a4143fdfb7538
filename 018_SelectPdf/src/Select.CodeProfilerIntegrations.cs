/*
 * Holds three optional callbacks for updating, committing and rolling back a transaction, where
 * each update receives the current pointer position and mouse buttons. ActionScope collects
 * deferred actions and runs them once, newest first, when it is disposed. EncodingOptions carries
 * one flag for replacing lone surrogate characters, and it is false unless set.
 */
using System;

#nullable enable

/// <summary>
/// Holds the callbacks invoked when a transaction is updated, committed or rolled back.
/// </summary>
internal sealed class TransactionCallbacks
{
    /// <summary>
    /// Unset callbacks stay null, so callers must check before invoking any of these three.
    /// </summary>
    private System.Action<TransactionCallbacks.PointerInput>? _update;
    private System.Action? _commit;
    private System.Action? _rollback;

    /// <summary>
    /// Gets or sets the Update delegate.
    /// </summary>
    public System.Action<PointerInput>? Update
    {
        get { return this._update; }
        set { this._update = value; }
    }

    /// <summary>
    /// Gets or sets the Commit delegate.
    /// </summary>
    public System.Action? Commit
    {
        get { return this._commit; }
        set { this._commit = value; }
    }

    /// <summary>
    /// Gets or sets the Rollback delegate.
    /// </summary>
    public System.Action? Rollback
    {
        get { return this._rollback; }
        set { this._rollback = value; }
    }

    /// <summary>
    /// Represents the pointer input passed to an update.
    /// </summary>
    public sealed class PointerInput
    {
        /// <summary>
        /// System.Nullable requires value types, so null here means the update supplied no position
        /// or no button state.
        /// </summary>
        private System.Nullable<PointerPosition> _position;
        private System.Nullable<MouseButton> _buttons;

        /// <summary>
        /// Gets or sets the pointer position.
        /// </summary>
        public PointerPosition? Position
        {
            get { return this._position; }
            set { this._position = value; }
        }

        /// <summary>
        /// Gets or sets the mouse buttons.
        /// </summary>
        public MouseButton? Buttons
        {
            get { return this._buttons; }
            set { this._buttons = value; }
        }
    }
}

/// <summary>
/// <see cref="IDisposable"/> helper that runs added actions on dispose.
/// </summary>
internal sealed class ActionScope : IDisposable
{
    private bool _isDisposed;
    /// <summary>
    /// Actions are kept in the order Defer added them. Dispose reverses this list in place.
    /// </summary>
    private readonly System.Collections.Generic.List<System.Action> _actions = new System.Collections.Generic.List<Action>();

    /// <summary>
    /// <see langword="true"/> if this object has been disposed.
    /// </summary>
    public bool IsDisposed
    {
        get { return this._isDisposed; }
        private set { this._isDisposed = value; }
    }

    /// <summary>
    /// Dispose all added <see cref="Action"/>s in the reverse order that they were added.
    /// </summary>
    public void Dispose()
    {
        // A repeated Dispose returns here, so each deferred action runs at most once.
        if (this.IsDisposed)
        {
            return;
        }

        // The flag is set before any action runs, so an action that calls Dispose again returns at
        // once.
        this.IsDisposed = true;
        // With Defer(A) then Defer(B), the actions run as B and then A.
        this._actions.Reverse();

        foreach (Action action in this._actions)
        {
            // If an action throws, the actions after it are skipped and are never run, because
            // IsDisposed is already true.
            action();
        }
    }

    /// <summary>
    /// Adds an <see cref="Action"/> to perform at dispose.
    /// </summary>
    /// <param name="a"><see cref="Action"/> to perform at dispose.</param>
    public void Defer(System.Action a)
    {
        // Once the scope is disposed, actions added here are stored but never run.
        this._actions.Add(a);
    }
}

/// <summary>
/// Options for text encoding.
/// </summary>
internal sealed class EncodingOptions
{
    private bool _replaceLoneSurrogates;
    /// <summary>
    /// Returns whether to replace invalid surrogate pairs or not.
    /// </summary>
    public bool ReplaceLoneSurrogates
    {
        get { return this._replaceLoneSurrogates; }
        set { this._replaceLoneSurrogates = value; }
    }
}
