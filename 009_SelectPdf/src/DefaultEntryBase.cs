/// <summary>
/// Base of widgets that paint their own content
/// </summary>
internal abstract class DefaultEntryBase : FormWidget
{
	#region Properties

	/// <summary>
	/// Gets the shape format of the widget.
	/// </summary>
	////
	//// <returns>The ShapeFormat.</returns>
	public ShapeFormat Entry()
	{
		return GetWidget().nab();
	}
	#endregion

	#region Override Methods

	/// <summary>
	/// Calls the base first, then may repaint through PaintContent, which does nothing unless a
	/// subclass overrides it.
	/// </summary>
	internal override void UpdateReadOnly()
	{
		base.UpdateReadOnly();

		// Repaints only when that object exists, isn't set to refresh and GetWidget().nad() is
		// null, painting onto Fill() of the same shape format that Entry() returns.
		if (__n5230b0ab818c1e4beeb5a503() != null)
		{
			if (!__n5230b0ab818c1e4beeb5a503().GetShouldRefresh() && GetWidget().nad() == null)
			{
				PaintContent(GetWidget().nab().Fill());
			}
		}
	}

	internal override void Initialize()
	{
		base.Initialize();
	}

	/// <summary>
	/// Paints the content of the widget
	/// </summary>
	////
	//// <param name="page">The PdfPage3 object.</param>
	protected virtual void PaintContent(PdfPage3 page)
	{
	}
	#endregion
}
