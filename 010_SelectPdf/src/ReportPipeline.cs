/*
 * Feeds filter values into a Canvas this pipeline creates and owns. Each tcx call first records
 * the value in the base, then asks the filter provider for a filter list between the two factories
 * reached through tcz(), and appends that list to the canvas.
 */
using System.Collections.Generic;

internal sealed partial class ReportPipeline : bse
{
	private readonly Canvas canvas;

	private readonly FilterProviderBase filterProvider;

	private readonly ErrorLog errorLog;

	public ReportPipeline(Context context, FilterProviderBase provider, ErrorLog log)
		: base(new ListenerSet())
	{
		canvas = new Canvas(new AttributeNode(), new LayoutFrame(), context);
		filterProvider = provider;
		errorLog = log;
		tcx(AttributeKey.aeur, new ReportHandler());
	}

	public Canvas GetEngine()
	{
		return canvas;
	}

	protected internal override void tcx(FilterKey name, IList<Value> value)
	{
		base.tcx(name, value);
		string key = name.ToString();
		ObjectFactory from = tcz().adti().seg();
		ObjectFactory to = tcz().adtj().seg();
		IList<Value> values = filterProvider.BuildFilterList(from, to, key, value, errorLog);
		AppendValues(canvas, values);
	}

	/// <summary>
	/// Writes each value with mdw, followed by jtv between values and jtw after the last. Three
	/// values give mdw, jtv, mdw, jtv, mdw, jtw, and an empty list writes nothing.
	/// </summary>
	private static void AppendValues(Canvas target, IList<Value> values)
	{
		int count = 0;
		foreach (Value item in values)
		{
			target.acxe().tiv().mdw(item);
			count++;
			if (values.Count > count)
			{
				target.acxe().tiv().jtv();
			}
			else
			{
				target.acxe().tiv().jtw();
			}
		}
	}
}
