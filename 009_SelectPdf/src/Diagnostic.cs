/*
 * Record of a reported error, set once by the constructor: its category, message text, argument
 * objects, an optional location frame and a call stack.
 */
using System;
using System.Collections.Generic;

internal sealed class Diagnostic
{
  private readonly ErrorCategory category;
  private readonly string text;
  private readonly IList<IScriptObject> args;
  private readonly CallFrame location;
  private readonly IList<CallFrame> stackTrace;

  // Constructor
  public Diagnostic(ErrorCategory category, string text, IList<IScriptObject> args, CallFrame location = null, IList<CallFrame> stackTrace = null)
  {
    this.category = category;
    this.text = text;
    this.args = args;
    this.location = location;
    // A null stack trace becomes an empty list, so StackTrace is never null.
    this.stackTrace = stackTrace ?? (IList<CallFrame>) new List<CallFrame>();
  }

  public ErrorCategory Type => category;

  public string Text => text;

  public IList<IScriptObject> Args => args;

  public CallFrame Location => location;

  public IList<CallFrame> StackTrace => stackTrace;
}
