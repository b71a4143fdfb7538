/*
 * Keeps a checked flag for a check-box control and mirrors it into the control's properties and
 * appearance state. SetChecked writes or removes one property entry, and only when the flag
 * actually changes. UpdateReadOnly then picks one of two appearance-state names from the flag.
 * Initialize draws the current state into the content graphics, while OnSpritesRefreshed redraws
 * all four appearance frames (normal and down, each on and off), so both states exist whatever the
 * current flag is.
 */
using System;
using System.Drawing;

internal sealed class CheckBox : MarkerControl
{
	private bool isChecked;
	public bool IsChecked()
	{
		return isChecked;
	}
	public void SetChecked(bool a)
	{
		// An equal value returns early, so repeated calls leave the properties untouched.
		if (isChecked != a)
		{
			isChecked = a;
			if (isChecked)
			{
				// Checking stores the same decoded value that UpdateReadOnly later uses as the
				// checked appearance state; unchecking removes the key instead of writing an off
				// value.
				GetProperties().SetKeyText(StringResolver.Decode(-75685825), StringResolver.Decode(-75576584));
				return;
			}
			GetProperties().Remove(StringResolver.Decode(-75685825));
		}
	}
	internal override void UpdateReadOnly()
	{
		base.UpdateReadOnly();
		// The appearance state is set only when an appearance already exists or the Changed flag
		// is set.
		if (Appearance() != null || Changed)
		{
			if (!IsChecked())
			{
				Model().SetAppearanceState(StringResolver.Decode(-75576586));
				return;
			}
			Model().SetAppearanceState(StringResolver.Decode(-75576584));
		}
	}
	internal override void Initialize()
	{
		base.Initialize();
		RenderState2 state = new RenderState2(Bounds(), FillPaint(), StrokePaint(), DashPattern(), BorderStyle(), BorderWidth(), OutlinePaint(), GetDisplayOrder());
		ButtonState buttonState = ButtonState.Checked;
		if (!IsChecked())
		{
			buttonState = ButtonState.Unchecked;
		}
		BorderPainter.DrawButton(GraphicsInfo().ContentGraphics(), state, ShapeName(Shape()), buttonState);
	}
	protected override void OnSpritesRefreshed()
	{
		base.OnSpritesRefreshed();
		// Frames are drawn at the origin with the control's size, while Initialize draws at
		// Bounds().
		RenderState2 state = new RenderState2(new RectangleF(PointF.Empty, Size()), FillPaint(), StrokePaint(), DashPattern(), BorderStyle(), BorderWidth(), OutlinePaint(), GetDisplayOrder());
		BorderPainter.DrawButtonFrame(Model().Appearances().Normal().On().Graphics(), state, ShapeName(Shape()), ButtonState.Checked, Action());
		BorderPainter.DrawButtonFrame(Model().Appearances().Normal().Off().Graphics(), state, ShapeName(Shape()), ButtonState.Unchecked, Action());
		BorderPainter.DrawButtonFrame(Model().Appearances().Down().On().Graphics(), state, ShapeName(Shape()), ButtonState.PressedChecked, Action());
		BorderPainter.DrawButtonFrame(Model().Appearances().Down().Off().Graphics(), state, ShapeName(Shape()), ButtonState.PressedUnchecked, Action());
	}
}
