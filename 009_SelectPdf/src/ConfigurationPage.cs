/*
 * A node that owns a PdfDestination2 settings object, made directly or from a page, and publishes
 * it through its observers whenever a change is raised.
 */
using System;

internal sealed class ConfigurationPage : NodeBase
{
	private PdfDestination2 _settings;

	public ConfigurationPage(PdfDestination2 value)
	{
		if (value == null)
		{
			throw new ArgumentNullException("element");
		}
		this._settings = value;
	}

	public ConfigurationPage(PdfPage4 document)
	{
		if (document == null)
		{
			throw new ArgumentNullException("document");
		}
		// The page is cast to DocumentCanvas to build fresh settings.
		this._settings = new PdfDestination2((DocumentCanvas)document);
	}

	public PdfDestination2 Settings()
	{
		return this._settings;
	}

	public void Settings(PdfDestination2 value)
	{
		// Null is rejected, and assigning the object already held does nothing.
		if (value == null)
		{
			throw new ArgumentNullException("value");
		}
		if ((object)value != this._settings)
		{
			this._settings = value;
		}
	}

	protected override void Initialize()
	{
		base.Initialize();
		// Registers OnChanging, so each change writes the settings current at that moment under
		// flowContent. The model entry is set once here.
		this.GetObservers().AddChangingHandler(new FrameHandler(this.OnChanging));
		this.GetObservers().SetEntry("model", new PdfName("string"));
	}

	private void OnChanging(object sender, ContextEventArgs2 e)
	{
		this.GetObservers().SetWrapped("flowContent", (ISource)this._settings);
	}
}
