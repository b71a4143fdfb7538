/*
 * Base for file-backed sources that expose a property bag as their PDF object. The constructor
 * rejects a null path without storing it, then calls Initialize. Initialize puts one fixed name
 * entry in the bag and subscribes HandleChanging, so the bag's changing event calls the subclass's
 * OnInitialize. NormalizePath gives subclasses a forward-slash form of a path.
 */
using System;
using System.Collections.Generic;
using System.IO;

public abstract class FileSource2 : ISource
{
	public FileSource2(string a)
	{
		if (a == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75577758));
		}
		this.Initialize();
	}

	internal PropertyBag3 GetActions()
	{
		return this.actions;
	}

	/// <summary>
	/// This runs from the base constructor, so an override runs before the derived constructor's
	/// body.
	/// </summary>
	protected virtual void Initialize()
	{
		this.actions.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75577735)));
		this.actions.AddChangingHandler(new FrameHandler(this.HandleChanging));
	}

	protected string NormalizePath(string a, bool c)
	{
		if (a == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75577848));
		}
		if (a.Length == 0)
		{
			throw new ArgumentException(StringResolver.Decode(-75577700));
		}
		// Backslashes become slashes first, so the removal and prefix checks below see only one
		// separator style.
		string text = a.Replace('\\', '/');
		text = text.Replace(StringResolver.Decode(-75686886), string.Empty);
		// Substring needs at least two characters here. A shorter result after the removal throws
		// ArgumentOutOfRangeException.
		if (text.Substring(0, 2) == StringResolver.Decode(-75673235))
		{
			// Drops the second character.
			text = text.Remove(1, 1);
		}
		// When c is false and the path does not already start with the prefix, the prefix is
		// added. When c is true, the start of the path is left as it is.
		if (text.Substring(0, 1) != StringResolver.Decode(-75671065) && !c)
		{
			text = StringResolver.Decode(-75671065) + text;
		}
		return text;
	}

	private void HandleChanging(object a, ContextEventArgs2 c)
	{
		this.OnInitialize();
	}

	PdfObject2 ISource.Provide()
	{
		return this.actions;
	}

	public abstract string Path();

	public abstract void SetPath(string p0);

	protected abstract void OnInitialize();

	private PropertyBag3 actions = new PropertyBag3();
}
