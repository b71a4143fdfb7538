/*
 * Owner-draws a TabControl whose tabs run down the left edge, or across the top when Alignment is
 * set to anything other than Left or Right. OnPaint fills the page area with TabBackColor and
 * draws an optional top line. For each tab in turn, it then draws the button, then the image and
 * caption, then raises CustomDrawTab so subscribers can draw on top. Setting Alignment through
 * this class also sets SizeMode and the tab size. Several base properties are hidden with new so
 * that owner drawing, multiline tabs and normal appearance stay fixed. HideTab and ShowTab remove
 * and reinsert pages in place of TabPage visibility.
 */
using SYTAREX.UI.Toolstrip;
using SYTAREX.UI.Extensions;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace SYTAREX.UI.Containers
{
    public class VerticalTabControl : TabControl
        {
        private SolidBrush _BackBrush;
        private Color _BackColor = Color.White;
        private bool _blnShowTopSeperator = true;
        private RenderStyles _RenderStyle;
        public VerticalTabControl() :
        base()
        {
            // UserPaint routes all drawing through OnPaint, so the base tab rendering is replaced
            // entirely.
            this.SetStyle(ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            // use double buffering
            DrawMode = TabDrawMode.OwnerDrawFixed;
            // we'll overwrite drawing
        }

        /// <summary>
        /// Raised once per tab during OnPaint, after the button and caption are drawn, so handlers
        /// draw on top of them.
        /// </summary>
        public delegate void CustomDrawTabDelegate(Graphics g, int TabPageIndex);
        public event CustomDrawTabDelegate CustomDrawTab;
        /// <summary>
        /// The tab rectangle is shifted one pixel left. Edges are chosen so the selected tab opens
        /// into the page area: a left-aligned selected tab gets no right edge, and a top-aligned
        /// one gets no bottom edge.
        /// </summary>
        private void DrawTabButton(Graphics g, int TabPageIndex)
        {
            var r = GetTabRect(TabPageIndex);
            r.X -= 1;
            if (SelectedIndex == TabPageIndex)
            {
                r.Width += 2;
                // The clip keeps the gradient, which is drawn one pixel taller above and below,
                // inside the widened tab rectangle.
                g.SetClip(r);
                var fillRect = new Rectangle(r.X, r.Y - 1, r.Width, r.Height + 2);
                PlasticGradientRenderer.DrawGradientRectangle(g, fillRect, PlasticGradientRenderer.ColorsSelected, ButtonBorders.Start);
                g.ResetClip();
                // The top edge is drawn for the first tab in a vertical strip, where no tab above
                // supplies it, and for every tab when the tabs are along the top.
                if (TabPageIndex == 0 | Alignment == TabAlignment.Top)
                    g.DrawTop(HeaderPen, r);
                if (Alignment == TabAlignment.Left)
                {
                    g.DrawLine(HeaderPen, r.Left, r.Top, r.Left, r.Bottom - 1);
                    g.DrawLine(HeaderPen, r.Left, r.Bottom - 1, r.Right - 1, r.Bottom - 1);
                }
                else if (Alignment == TabAlignment.Top)
                {
                    r.Height -= 1;
                    g.DrawLeft(HeaderPen, r);
                    g.DrawRight(HeaderPen, r);
                }
            }
            else
            {
                if (Alignment == TabAlignment.Top)
                    r.Height += 1;
                // Unselected tabs are filled with a light vertical gradient.
                using (Brush b = new LinearGradientBrush(r, Color.WhiteSmoke, Color.Gainsboro, LinearGradientMode.Vertical))
                    g.FillRectangle(b, r);
                if (TabPageIndex == 0 | Alignment == TabAlignment.Top)
                    g.DrawTop(HeaderPen, r);
                if (Alignment == TabAlignment.Left)
                {
                    r.Height -= 1;
                    g.DrawLeft(HeaderPen, r);
                    g.DrawBottom(HeaderPen, r);
                }
                else if (Alignment == TabAlignment.Top)
                {
                    r.Height -= 2;
                    g.DrawBottom(HeaderPen, r);
                    g.DrawRight(HeaderPen, r);
                    g.DrawLeft(HeaderPen, r);
                }
            }
        }
        /// <summary>
        /// Places the image first, then the caption in the remaining width, vertically centered.
        /// Captions are drawn in Segoe UI 9 pt, bold for the selected tab, not in the control's
        /// Font.
        /// </summary>
        private void DrawTabText(Graphics g, int TabPageIndex)
        {
            var page = TabPages[TabPageIndex];
            var img = GetPageImage(TabPageIndex);
            var tr = GetTabRect(TabPageIndex);
            tr.X += 2;
            tr.Width -= 2;
            if (img != null)
            {
                if (Alignment == TabAlignment.Left)
                {
                    // For left tabs the image sits at x = 6 and is vertically centered; for
                    // example, a tab at Top 24 with Height 22 and a 16-pixel image gives y = 24 +
                    // 11 − 8 = 27.
                    g.DrawImage(img, 6, tr.Top + tr.Height / 2 - img.Height / 2);
                }
                else
                {
                    g.DrawImage(img, tr.Left + 2, tr.Top + tr.Height / 2 - img.Height / 2);
                }

                tr.X += img.Width + 3;
                // The caption rectangle moves right by the image width plus 3 and narrows by the
                // image width plus 10.
                tr.Width -= img.Width + 6 + 4;
            }
            using (var stringFormat = new StringFormat())
            {
                stringFormat.LineAlignment = StringAlignment.Center;
                if (SelectedIndex == TabPageIndex)
                {
                    using (var treeFont = new Font("Segoe UI", 9, FontStyle.Bold))
                        g.DrawString(page.Text, treeFont, Brushes.Black, tr, stringFormat);
                }
                else
                {
                    // Unselected captions are drawn in the regular weight.
                    using (var treeFont = new Font("Segoe UI", 9, FontStyle.Regular))
                        g.DrawString(page.Text, treeFont, Brushes.Black, tr, stringFormat);
                }
            }
        }
        /// <summary>
        /// ImageKey takes priority over ImageIndex; the result is null when there is no ImageList
        /// or the page has neither set.
        /// </summary>
        private Image GetPageImage(int TabPageIndex)
        {
            var p = TabPages[TabPageIndex];
            if (ImageList is not null)
            {
                if (!string.IsNullOrEmpty(p.ImageKey))
                    return ImageList.Images[p.ImageKey];
                else if (p.ImageIndex > -1)
                    return ImageList.Images[p.ImageIndex];
            }

            return null;
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            foreach (TabPage p in TabPages)
                p.Margin = new Padding(0);
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
            // smooth fonts
            // draw a background rectangle
            // the Control appearance Tab Style (except the stupid predefined Tab styles) doesn't support being vertical
            // with Multiline.
            // We do our own drawing, and must set as behcavior DrawMode.OwnerDrawFixed

            // Draw a background Rectangle behind the tab pages, with a gray border
            Rectangle tabPageRect;
            // ItemSize.Height is the horizontal depth of the tab strip when tabs are on the left.
            // For example, with ItemSize (22,120) and a 400×300 control, the page area is (122, 2,
            // 275, 297); with tabs on top, it is (1, 23, 398, 276).
            if (Alignment == TabAlignment.Left)
            {
                tabPageRect = new Rectangle(ItemSize.Height + 2, 2, Width - ItemSize.Height - 4 - 1, Height - 4 + 1);
            }
            else
            {
                tabPageRect = new Rectangle(1, ItemSize.Height + 1, Width - 2, Height - ItemSize.Height - 2);
            }

            g.FillRectangle(BackBrush, tabPageRect);
            g.DrawRectangle(Pens.Gray, tabPageRect);

            if (_blnShowTopSeperator)
                g.DrawLine(Pens.Gray, 0, 0, Width, 0);
            // Draw the Buttons and Text
            for (int i = 0, loopTo = TabPages.Count - 1; i <= loopTo; i++)
            {
                DrawTabButton(g, i);
                DrawTabText(g, i);
                // if a listner is attached, fire event to draw images or other things
                if (CustomDrawTab is not null)
                    CustomDrawTab(g, i);
            }
        }
        // have to add some advanced functionality to "Hide" and "show" tabs, which are typically controlled with "Visible"
        public void HideTab(TabPage tab)
        {
            // Removing the page from TabPages hides it; the page object stays usable for ShowTab.
            if (TabPages.Contains(tab))
                TabPages.Remove(tab);
        }
        /// <summary>
        /// With the default, the page is appended. A negative index counts from the end: with 3
        /// pages, −1 inserts at position 2, before the last page. A page already in the collection
        /// is left where it is.
        /// </summary>
        public void ShowTab(TabPage tab, int index = -999)
        {
            if (!TabPages.Contains(tab))
            {
                if (index == -999)
                {
                    TabPages.Add(tab);
                }
                else if (index < 0)
                {
                    TabPages.Insert(TabPages.Count + index, tab);
                }
                else
                {
                    TabPages.Insert(index, tab);
                }
            }
        }
        /// <summary>
        /// Created on first paint and cached; TabBackColor disposes it when the color changes, so
        /// the next read builds a brush of the new color.
        /// </summary>
        private SolidBrush BackBrush
        {
            get
            {
                if (_BackBrush is null)
                    _BackBrush = new SolidBrush(_BackColor);
                return _BackBrush;
            }
        }

        /// <summary>
        /// Right is mapped to Left, and every other value to Top. The size layout runs only when
        /// the property is set through this type, because it hides the base property.
        /// </summary>
        public new TabAlignment Alignment
        {
            get
            {
                return base.Alignment;
            }

            set
            {
                if (value == TabAlignment.Left | value == TabAlignment.Right)
                    base.Alignment = TabAlignment.Left;
                else
                    base.Alignment = TabAlignment.Top;
                PerformOrientationLayout();
            }
        }

        private void PerformOrientationLayout()
        {
            if (Alignment == TabAlignment.Left)
            {
                SizeMode = TabSizeMode.Fixed;
                // Vertical tabs use a fixed size whose Height (120) is the on-screen width of the
                // strip.
                base.ItemSize = new Size(22, 120);
            }
            else if (Alignment == TabAlignment.Top)
            {
                SizeMode = TabSizeMode.Normal;
                base.ItemSize = new Size(120, 22);
            }
        }

        /// <summary>
        /// Only applies to left-aligned tabs. It measures each caption in the bold control font,
        /// adds the image width plus 2 and then 30 plus padding, and uses the largest result as the
        /// strip width. For example, a 60-pixel caption with a 16-pixel image and padding 0 gives
        /// 108. Reading Handle creates the window handle if it does not exist yet.
        /// </summary>
        public void AutosizeTabWidth(int padding = 0)
        {
            if (Alignment != TabAlignment.Left)
                return;
            int maxWidth = 0;

            // Get the actual rendering graphics context
            using (var g = Graphics.FromHwnd(Handle))
            {
                using (var boldFont = new Font(Font, FontStyle.Bold))
                {
                    foreach (TabPage tabPage in TabPages)
                    {
                        var textWidth = g.MeasureString(tabPage.Text, boldFont);
                        if (ImageList is not null)
                        {
                            if (!string.IsNullOrEmpty(tabPage.ImageKey) && ImageList.Images.ContainsKey(tabPage.ImageKey))
                            {
                                textWidth.Width += ImageList.Images[tabPage.ImageKey].Width + 2;
                            }
                            else if (tabPage.ImageIndex > -1 && ImageList.Images.Count > tabPage.ImageIndex)
                            {
                                textWidth.Width += ImageList.Images[tabPage.ImageIndex].Width + 2;
                            }
                        }

                        textWidth.Width += 30 + padding; // account for arrows and spacing

                        if (textWidth.Width > maxWidth)
                        {
                            maxWidth = (int)textWidth.Width;
                        }
                    }
                }
            }

            // Width stays 22, which is the tab height in the vertical strip.
            ItemSize = new Size(22, maxWidth);
        }


        [System.ComponentModel.Browsable(false)]
        public new TabAppearance Appearance
        {
            get
            {
                return base.Appearance;
            }

            set
            {
                // The assigned value is ignored; appearance is always Normal because OnPaint draws
                // the tabs itself.
                base.Appearance = TabAppearance.Normal;
            }
        }


        internal Pen HeaderPen
        {
            get
            {
                // A shared stock pen, so callers must not dispose it.
                return Pens.Gray;
            }
        }

        public bool ShowTopSeperator
        {
            get
            {
                return _blnShowTopSeperator;
            }

            set
            {
                _blnShowTopSeperator = value;
                Invalidate();
            }
        }

        [System.ComponentModel.Browsable(true)]
        [System.ComponentModel.DefaultValue(typeof(Color), "White")]
        public Color TabBackColor
        {
            get
            {
                return _BackColor;
            }

            set
            {
                if (_BackColor != value)
                {
                    _BackColor = value;
                    if (_BackBrush is not null)
                    {
                        _BackBrush.Dispose();
                        _BackBrush = null;
                    }

                    Invalidate();
                }
            }
        }

        [System.ComponentModel.Browsable(false)]
        public new TabDrawMode DrawMode
        {
            get
            {
                return base.DrawMode;
            }

            set
            {
                // Always owner-draw fixed, whatever is assigned, because the tab drawing in this
                // class depends on it.
                base.DrawMode = TabDrawMode.OwnerDrawFixed;
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.DefaultValue(typeof(Color), "22, 120")]
        public new Size ItemSize
        {
            get
            {
                return base.ItemSize;
            }

            set
            {
                base.ItemSize = value;
            }
        }

        [System.ComponentModel.Browsable(false)]
        public new bool Multiline
        {
            get
            {
                return base.Multiline;
            }

            set
            {
                // Always multiline, whatever is assigned.
                base.Multiline = true;
            }
        }

        /// <summary>
        /// Swaps width and height against ItemSize, so for left tabs TabSize (120,22) reads as
        /// on-screen width × height.
        /// </summary>
        public Size TabSize
        {
            get
            {
                return new Size(ItemSize.Height, ItemSize.Width);
            }

            set
            {
                ItemSize = new Size(value.Height, value.Width);
                Invalidate();
            }
        }

        public RenderStyles RenderStyle
        {
            get
            {
                return _RenderStyle;
            }

            // Only stores the value; it does not trigger a repaint.
            set
            {
                _RenderStyle = value;
            }
        }

        public enum RenderStyles
        {
            Normal,
            Plastic
        }
    }
}
