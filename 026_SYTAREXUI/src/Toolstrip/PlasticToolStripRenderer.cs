namespace SYTAREX.UI.Toolstrip
{
    public enum OfficeRendererStyles { Office2007, Office2010 }

    /// <summary>
    /// Renders tool strips, menus and status strips with the plastic gradient buttons.
    /// </summary>
    public class PlasticToolStripRenderer : ToolStripProfessionalRenderer
    {
        /// <summary>
        /// Drop-down buttons show their background when not hovered.
        /// </summary>
        internal bool _blnShowDropButtons;

        public OfficeRendererStyles OfficeRendererStyle { get; set; } = OfficeRendererStyles.Office2010;

        /// <summary>
        /// Buttons show their background when not hovered.
        /// </summary>
        public bool ShowButtonAlways { get; set; }

        protected override void OnRenderToolStripBackground(ToolStripRenderEventArgs e)
        {
            if (e.ToolStrip is ToolStripDropDown)
            {
                base.OnRenderToolStripBackground(e);
                return;
            }
            var top = OfficeRendererStyle == OfficeRendererStyles.Office2007 ? Color.FromArgb(227, 239, 255) : Color.FromArgb(250, 250, 250);
            var bottom = OfficeRendererStyle == OfficeRendererStyles.Office2007 ? Color.FromArgb(190, 214, 244) : Color.FromArgb(228, 231, 236);
            if (e.AffectedBounds.Width > 0 && e.AffectedBounds.Height > 0)
                using (var brush = new System.Drawing.Drawing2D.LinearGradientBrush(e.AffectedBounds, top, bottom, 90f))
                    e.Graphics.FillRectangle(brush, e.AffectedBounds);
        }

        protected override void OnRenderButtonBackground(ToolStripItemRenderEventArgs e)
        {
            bool isChecked = e.Item is ToolStripButton button && button.Checked;
            PaintItem(e, isChecked, ShowButtonAlways);
        }

        protected override void OnRenderDropDownButtonBackground(ToolStripItemRenderEventArgs e) => PaintItem(e, false, _blnShowDropButtons || ShowButtonAlways);

        protected override void OnRenderSplitButtonBackground(ToolStripItemRenderEventArgs e)
        {
            PaintItem(e, false, _blnShowDropButtons || ShowButtonAlways);
            var split = (ToolStripSplitButton)e.Item;
            DrawArrow(new ToolStripArrowRenderEventArgs(e.Graphics, split, split.DropDownButtonBounds, Color.Black, ArrowDirection.Down));
        }

        protected override void OnRenderMenuItemBackground(ToolStripItemRenderEventArgs e)
        {
            if (e.Item.Selected && e.Item.Enabled)
                PlasticGradientRenderer.DrawGradientRectangle(e.Graphics, new Rectangle(Point.Empty, e.Item.Size), PlasticGradientRenderer.ColorsSelected, ButtonBorders.Full);
            else
                base.OnRenderMenuItemBackground(e);
        }

        void PaintItem(ToolStripItemRenderEventArgs e, bool isChecked, bool always)
        {
            var item = e.Item;
            bool pressed = item.Pressed;
            bool selected = item.Selected;
            if (!item.Enabled || !(pressed || selected || isChecked || always))
                return;
            PlasticGradientRenderer.PaintBackground(e.Graphics, new Rectangle(Point.Empty, item.Size), item.Enabled, isChecked, selected, pressed, ButtonBorders.Full, null);
        }
    }
}
