/*
 * Supplies an outline entry's destination and its target file name. The destination is built on
 * first request from the PDF destination array stored under "destval", and the name comes from
 * "internal-destination-file". Once built, the destination is stored through the base class and
 * returned directly afterwards; Binder().aqnn turns stored values into objects.
 */
using System.Drawing;


internal sealed class OutlineItem : NamedElement3
{
	public override PdfDestination2 Item()
	{
		return this.ResolveDestination();
	}

	public override void SetItem(PdfDestination2 value)
	{
		base.SetItem(value);
	}

	/// <summary>
	/// Returns an empty string when the property is absent.
	/// </summary>
	public override string Name()
	{
		string result = string.Empty;
		if (this.Properties().ContainsKey2("internal-destination-file"))
		{
			result = ((PdfObject2)this.Binder().aqnn(this.Properties().GetValue("internal-destination-file")) as TextValue).acky();
		}
		return result;
	}

	public override void SetName(string value)
	{
		base.SetName(value);
	}

	/// <summary>
	/// Runs only while no destination is stored. Entry 0 is a page reference looked up among the
	/// document's pages, and entry 1 is the fit name. If no page is found, nothing is stored and
	/// the next call tries again.
	/// </summary>
	private PdfDestination2 ResolveDestination()
	{
		if (this.Properties().ContainsKey2("destval") && base.Item() == null)
		{
			ObjectArray2 array = this.Binder().aqnn(this.Properties().GetValue("destval")) as ObjectArray2;
			if (array != null && array.GetCount() > 1)
			{
				ValueReference reference = array[0] as ValueReference;
				DocumentCanvas page = null;
				if (reference != null)
				{
					PropertyBag3 pageDictionary = this.Binder().aqnn(reference) as PropertyBag3;
					if (pageDictionary != null)
					{
						page = (this.Binder().aqnj() as PdfDocument3).GetPages().mqq(pageDictionary);
					}
				}
				PdfName fitName = array[1] as PdfName;
				if (fitName != null)
				{
					if (fitName.GetName() == "FitH" || fitName.GetName() == "FitBH")
					{
						if (array.GetCount() > 2)
						{
							NumericValue top = array[2] as NumericValue;
							if (page != null)
							{
								// Turns the top from bottom-up page space into a top-down y: page
								// height 792 and top 700 give 92. A missing top gives y 0 and a
								// disabled destination.
								float y = (top == null) ? 0f : (page.__n2233a72ebfd72adeb1235ea9().Height - top.FloatValue());
								base.SetItem(new PdfDestination2(page, new PointF(0f, y)));
								base.Item().DestinationKind(DestinationFit.FitH);
								if (top == null)
								{
									base.Item().Enabled(false);
								}
							}
						}
					}
					else if (fitName.GetName() == "XYZ" && array.GetCount() > 3)
					{
						NumericValue left = array[2] as NumericValue;
						NumericValue top2 = array[3] as NumericValue;
						NumericValue zoom = null;
						if (array.GetCount() > 4)
						{
							zoom = (array[4] as NumericValue);
						}
						if (page != null)
						{
							float y2 = (top2 == null) ? 0f : (page.__n2233a72ebfd72adeb1235ea9().Height - top2.FloatValue());
							float x = (left == null) ? 0f : left.FloatValue();
							base.SetItem(new PdfDestination2(page, new PointF(x, y2)));
							if (zoom != null)
							{
								base.Item().Scale(zoom.FloatValue());
							}
							// A missing left, top or zoom disables the destination, but the
							// position is still stored.
							if (left == null || top2 == null || zoom == null)
							{
								base.Item().Enabled(false);
							}
						}
					}
					else if (page != null && fitName.GetName() == "Fit")
					{
						base.SetItem(new PdfDestination2(page));
						base.Item().DestinationKind(DestinationFit.FitToPage);
					}
				}
			}
		}
		return base.Item();
	}
}
