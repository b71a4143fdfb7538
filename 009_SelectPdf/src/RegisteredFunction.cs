/*
 * Runs a host delegate that page script has called, then sends its result or error back through
 * the session under the function's name and call id. Unless the call is trivial, the call's
 * arguments are loaded from the session first. An argument whose key parses as an in-range index
 * and whose remote subtype is a node fills that slot in args, and every other loaded handle is
 * queued for disposal. Task results are awaited before the reply is sent. All queued disposals are
 * awaited in the outer finally, whether the call succeeded, failed or the error report itself
 * failed.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Threading.Tasks;
using Microsoft.Extensions.Logging;

internal sealed class RegisteredFunction
{
	private readonly string name;

	private readonly Delegate function;

	private readonly string initSource;

	public RegisteredFunction(string name, Delegate function, string initSource)
	{
		this.name = name;
		this.function = function;
		this.initSource = initSource;
	}

	public string Name
	{
		get
		{
			var result = name;
			return result;
		}
	}

	public Delegate Function
	{
		get
		{
			var result = function;
			return result;
		}
	}

	public string InitSource
	{
		get
		{
			var result = initSource;
			return result;
		}
	}

	/// <summary>
	/// The id ties the reply to one script call. When isTrivial is false, args must be non-null
	/// because its Length is read for every loaded key.
	/// </summary>
	internal async Task InvokeAsync(PageSession context, int id = 0, object[] args = null, bool isTrivial = false)
	{
		// Disposals are collected here and awaited together at the end instead of one at a time
		// inside the loops.
		var pendingDisposals = new List<Task>();
		try
		{
			try
			{
				if (!isTrivial)
				{
					IScriptObject argumentsHandle = await context.__n469461561255b1c8cb71ed95(StringResolver.Decode(-75669936), new object[]
					{
						Name,
						id,
					}).ConfigureAwait(continueOnCapturedContext: false);
					try
					{
						Dictionary<string, IScriptObject> properties = await argumentsHandle.LoadAllAsync().ConfigureAwait(continueOnCapturedContext: false);
						foreach (KeyValuePair<string, IScriptObject> item in properties)
						{
							IScriptObject value = item.Value;
							// Keys that aren't integers, or are past the end of args, are only
							// disposed; with args of length 2, key "2" is dropped.
							if (int.TryParse(item.Key, out int index) && args.Length > index)
							{
								if (((IRemoteObject)value).RemoteObject.Subtype == brz.Node)
								{
									args[index] = value;
									continue;
								}
								pendingDisposals.Add(value.DisposeAsync().AsTask());
								continue;
							}
							pendingDisposals.Add(value.DisposeAsync().AsTask());
						}
					}
					finally
					{
						// The argument holder is released even when loading its properties throws.
						await argumentsHandle.DisposeAsync().ConfigureAwait(continueOnCapturedContext: false);
					}
				}

				object result = await BindingBridge.InvokeBinding(Function, args).ConfigureAwait(continueOnCapturedContext: false);
				// Awaiting here means a faulted task reaches the catch below instead of being
				// reported as a result.
				if (result is Task task)
				{
					await task.ConfigureAwait(continueOnCapturedContext: false);
					if (task.GetType().IsGenericType)
					{
						// Only generic tasks are unwrapped by reflection; a plain Task stays as
						// the result object itself.
						result = task.GetType().GetProperty(StringResolver.Decode(-75669564))?.GetValue(task);
					}
				}

				await context.__n4d23fac8187fa91ccaa99e4a(StringResolver.Decode(-75669551), new object[]
				{
					Name,
					id,
					result,
				}).ConfigureAwait(continueOnCapturedContext: false);

				// Script wrappers in args are queued for disposal only after the reply has been
				// sent.
				foreach (object arg in args ?? Array.Empty<object>())
				{
					if (arg is ScriptBase script)
					{
						pendingDisposals.Add(script.DisposeAsync().AsTask());
					}
				}
			}
			catch (Exception ex)
			{
				Exception error = ex;
				// Reflection wraps the delegate's own exception, so it is unwrapped to report the
				// real message and stack.
				if (error is TargetInvocationException && error.InnerException != null)
				{
					error = error.InnerException;
				}
				try
				{
					await context.__n4d23fac8187fa91ccaa99e4a(StringResolver.Decode(-75669637), new object[]
					{
						Name,
						id,
						error.Message,
						error.StackTrace,
					}).ConfigureAwait(continueOnCapturedContext: false);
				}
				catch (Exception reportError)
				{
					// A failed error report is only logged, so InvokeAsync still completes without
					// throwing.
					ILogger<RegisteredFunction> logger = context.Client.Connection.LoggerFactory.CreateLogger<RegisteredFunction>();
					logger.LogError(reportError.ToString(), Array.Empty<object>());
				}
			}
		}
		finally
		{
			await Task.WhenAll(pendingDisposals).ConfigureAwait(continueOnCapturedContext: false);
		}
	}
}
