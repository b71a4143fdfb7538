/*
 * Draws owner-drawn combo boxes, pickers, list items and tool buttons with GDI+, and keeps
 * lightweight clickable regions that are painted onto a host surface. Callers turn state flags
 * into a style enum with the *FromFlags methods. GetColorFromStyle maps that enum to a fill and
 * border colour from StandardColors, and a colour-based overload then paints the box and shrinks a
 * working rectangle as it places the arrow, the image and the text. GDIItem and GDIButton wrap one
 * rectangle (_region) that is sized, positioned relative to a rectangle or point, hit-tested
 * against the mouse and painted with hover or pressed backgrounds. GDIList stores these items and
 * finds them by key or point. StandardUI creates shared fonts on first use and caches them.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;
using SYTAREX.UI.Extensions;
using SYTAREX.UI.Toolstrip;

namespace SYTAREX.UI
{
    /// <summary>
    /// Stateless drawing helpers. Every method draws through the Graphics it is given and keeps
    /// nothing between calls.
    /// </summary>
    public static class ControlRenderHelper
    {
        /// <summary>
        /// Visual states for combo-like boxes. Disabled also hides the drop-down arrow and dims the
        /// text in DrawCombo.
        /// </summary>
        public enum ComboDrawStyle
        {
            Normal,
            MouseOver,
            Pressed,
            Selected,
            Disabled,
            ReadOnly
        }

        /// <summary>
        /// States for tool-button backgrounds. DrawToolBackground draws nothing at all for Normal
        /// and Disabled.
        /// </summary>
        public enum ToolDrawStyle
        {
            Normal,
            Hilight,
            Pressed,
            Checked,
            Disabled,
        }

        /// <summary>
        /// Visual states for list rows, resolved by ItemStyleFromFlags and coloured by the
        /// ListItemStyle overload of GetColorFromStyle.
        /// </summary>
        public enum ListItemStyle
        {
            Normal,
            MouseOver,
            Pressed,
            Selected,
            Disabled,
            ReadOnly
        }

        /// <summary>
        /// Both out values are set to the normal colours before the switch, so Normal, and any
        /// value outside the enum, falls through with them. Disabled, Pressed and Selected replace
        /// only the fill and keep the normal border. ReadOnly and MouseOver replace both colours.
        /// </summary>
        private static void GetColorFromStyle(ComboDrawStyle style, out Color fillColor, out Color borderColor)
        {
            fillColor = StandardColors.ComboFillNormal;
            borderColor = StandardColors.ComboBorderNormal;
            switch (style)
            {
                case ComboDrawStyle.Disabled:
                    fillColor = StandardColors.ComboFillDisabled;
                    return;
                case ComboDrawStyle.ReadOnly:
                    fillColor = StandardColors.ComboFillReadOnly;
                    borderColor = StandardColors.ComboBorderReadOnly;
                    return;
                case ComboDrawStyle.MouseOver:
                    fillColor = StandardColors.ComboFillMouseOver;
                    borderColor = StandardColors.ComboBorderMouseOver;
                    return;
                case ComboDrawStyle.Pressed:
                    fillColor = StandardColors.ComboFillPressed;
                    return;
                case ComboDrawStyle.Selected:
                    fillColor = StandardColors.ComboFillSelected;
                    return;
            }
        }

        /// <summary>
        /// The list-row default fill is ListItemFillNormal2, not ListItemFillNormal. ReadOnly
        /// borrows the combo read-only border, and only MouseOver uses a list-specific border.
        /// </summary>
        private static void GetColorFromStyle(ListItemStyle style, out Color fillColor, out Color borderColor)
        {
            fillColor = StandardColors.ListItemFillNormal2;
            borderColor = StandardColors.ListItemBorderNormal;
            switch (style)
            {
                case ListItemStyle.Disabled:
                    fillColor = StandardColors.ListItemFillDisabled;
                    return;
                case ListItemStyle.ReadOnly:
                    fillColor = StandardColors.ListItemFillReadOnly;
                    borderColor = StandardColors.ComboBorderReadOnly;
                    return;
                case ListItemStyle.MouseOver:
                    fillColor = StandardColors.ListItemFillMouseOver;
                    borderColor = StandardColors.ListItemBorderMouseOver;
                    return;
                case ListItemStyle.Pressed:
                    fillColor = StandardColors.ListItemFillPressed;
                    return;
                case ListItemStyle.Selected:
                    fillColor = StandardColors.ListItemFillSelected;
                    return;
            }
        }

        /// <summary>
        /// Draws a downward chevron from two 1.5px black lines, placed 3px in from r's right edge
        /// and centred vertically. For r = (0,0,100,22): X = 100 - 10 = 90, and Y = 0 + 11 - 4 +
        /// 1.5 = 8.5. ARROW_WIDTH / 2 is integer division, giving 3. So the lines run (90,8.5) to
        /// (93,12) and (94,12) to (97,8.5).
        /// </summary>
        public static void DrawArrow(Graphics g, Rectangle r)
        {
            float X;
            float Y;
            X = r.Right - (3 + ARROW_WIDTH);
            Y = (r.Y + (r.Height / 2) - ARROW_HEIGHT) + 1.5f;
            using (var p = new Pen(Color.Black, 1.5f))
            {
                g.DrawLine(p, X, Y, X + (ARROW_WIDTH / 2), (Y + ARROW_HEIGHT) - 0.5f);
                g.DrawLine(p, X + (ARROW_WIDTH / 2) + 1, (Y + ARROW_HEIGHT) - 0.5f, X + ARROW_WIDTH, Y);
            }
        }

        /// <summary>
        /// Resolves colours from the style and forwards to the colour overload. The Disabled flag
        /// is derived from the style itself, so a Disabled style both greys the text and drops the
        /// arrow.
        /// </summary>
        public static void DrawCombo(Graphics g,
            Rectangle rect,
            ComboDrawStyle style,
            Image image = null,
            string text = null,
            Font font = null,
            bool drawArrow = true,
            StringAlignment Alignment = StringAlignment.Near
            )
        {
            Color fillColor = StandardColors.ComboFillNormal;
            Color borderColor = StandardColors.ComboBorderNormal;
            GetColorFromStyle(style, out fillColor, out borderColor);
            DrawCombo(g,
                rect,
                fillColor,
                borderColor,
                image,
                text,
                font,
                drawArrow,
                style == ComboDrawStyle.Disabled,
                Alignment
                );
        }

        /// <summary>
        /// Paints the box and then lays out its content left to right inside a shrinking rectangle.
        /// Rectangle is a struct, so every adjustment below changes only this local copy and never
        /// the caller's value.
        /// </summary>
        public static void DrawCombo(Graphics g,
                   Rectangle rect,
                   Color fillColor,
                   Color borderColor,
                   Image image = null,
                   string text = null,
                   Font font = null,
                   bool drawArrow = true,
                   bool Disabled = false,
                       StringAlignment Alignment = StringAlignment.Near
            )
        {
            // The box is drawn one pixel narrower than the requested width.
            rect.Width--;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            g.DrawBox(rect, fillColor, borderColor);

            // Insets the content by 2px on each side. Width 100 becomes 99 after the decrement
            // above, then X = 2 and Width = 95 here.
            rect.Inflate(-2, 0);

            // The arrow is placed against the inset right edge, and the content width then shrinks
            // by ARROW_WIDTH (7) so the image and text are laid out in the remainder. A disabled
            // combo draws no arrow and keeps the full width.
            if (drawArrow && !Disabled)
            {
                DrawArrow(g, rect);
                rect.Width -= ARROW_WIDTH;
            }

            if (image != null)
            {
                // A further 1px horizontal inset is applied, then the image is centred vertically
                // at its natural size. With a height of 22 and a 16px image, y = top + 11 - 8 =
                // top + 3. The text area then starts image width + 2 pixels to the right.
                rect.Inflate(-1, 0);
                // Draw the image.
                int x = rect.X;
                int y = rect.Top + rect.Height / 2 - image.Height / 2;
                g.DrawImage(image, x, y);
                // Adjust the rectangle around the image.
                int increase = image.Width + 2;
                rect.X += increase;
                rect.Width -= increase;
            }

            if (!string.IsNullOrEmpty(text))
            {
                // The text area loses one pixel of height before drawing. Text is drawn on one
                // line, centred vertically and trimmed with an ellipsis. It falls back to the
                // shared UI font when font is null and uses DimGray when disabled.
                rect.Height--;

                if (font == null)
                    font = StandardUI.StandardUIFont;

                using (var sf = new StringFormat())
                {
                    sf.LineAlignment = StringAlignment.Center;
                    sf.Trimming = StringTrimming.EllipsisCharacter;
                    sf.FormatFlags = StringFormatFlags.NoWrap;
                    sf.Alignment = Alignment;
                    g.DrawString(text, font, Disabled ? Brushes.DimGray : Brushes.Black, rect, sf);
                }
            }
        }
        /// <summary>
        /// Unlike DrawCombo, the disabled flag here is a separate argument and is not derived from
        /// style. A Disabled style with disabled false therefore paints disabled colours with black
        /// text.
        /// </summary>
        public static void DrawListItem(Graphics g,
            Rectangle rect,
            ListItemStyle style,
            Image image = null,
            string text = null,
            Font font = null,
            bool disabled = false,
            StringAlignment Alignment = StringAlignment.Near
            )
        {
            Color fillColor = StandardColors.ComboFillNormal;
            Color borderColor = StandardColors.ComboBorderNormal;
            GetColorFromStyle(style, out fillColor, out borderColor);
            DrawListItem(g,
                rect,
                fillColor,
                borderColor,
                image,
                text,
                font,
                disabled,
                Alignment
                );
        }

        /// <summary>
        /// Uses the same box, inset, image and text layout as the colour overload of DrawCombo, but
        /// draws no arrow, so the text can use the full inset width.
        /// </summary>
        public static void DrawListItem(Graphics g,
                   Rectangle rect,
                   Color fillColor,
                   Color borderColor,
                   Image image = null,
                   string text = null,
                   Font font = null,
                   bool Disabled = false,
                       StringAlignment Alignment = StringAlignment.Near
            )
        {
            rect.Width--;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            g.DrawBox(rect, fillColor, borderColor);

            rect.Inflate(-2, 0);

            if (image != null)
            {
                rect.Inflate(-1, 0);
                // Draw the image.
                int x = rect.X;
                int y = rect.Top + rect.Height / 2 - image.Height / 2;
                g.DrawImage(image, x, y);
                // Adjust the rectangle around the image.
                int increase = image.Width + 2;
                rect.X += increase;
                rect.Width -= increase;
            }

            if (!string.IsNullOrEmpty(text))
            {
                rect.Height--;

                if (font == null)
                    font = StandardUI.StandardUIFont;

                using (var sf = new StringFormat())
                {
                    sf.LineAlignment = StringAlignment.Center;
                    sf.Trimming = StringTrimming.EllipsisCharacter;
                    sf.FormatFlags = StringFormatFlags.NoWrap;
                    sf.Alignment = Alignment;
                    g.DrawString(text, font, Disabled ? Brushes.DimGray : Brushes.Black, rect, sf);
                }
            }
        }

        public const int HEIGHT = 22; //pixels
        private const int PAD = 2; // pixels
        private const float RADIUS = 1f;
        /// <summary>
        /// The arrow size is used both for the chevron geometry in DrawArrow and for the width
        /// DrawCombo reserves after drawing it.
        /// </summary>
        private const int ARROW_WIDTH = 7;
        private const int ARROW_HEIGHT = 4;

        /// <summary>
        /// Behaves like the style overload of DrawCombo, except that the Normal state fills with
        /// ComboFillNormalText instead of the grey combo fill. Every other state uses the same
        /// colours.
        /// </summary>
        public static void DrawPicker(Graphics g,
            Rectangle rect,
            ComboDrawStyle style,
            Image image = null,
            string text = null,
            Font font = null,
            bool drawArrow = true,
            StringAlignment Alignment = StringAlignment.Near
            )
        {
            Color fillColor = StandardColors.ComboFillNormal;
            Color borderColor = StandardColors.ComboBorderNormal;
            GetColorFromStyle(style, out fillColor, out borderColor);
            if (style == ComboDrawStyle.Normal) fillColor = StandardColors.ComboFillNormalText;
            DrawCombo(g,
                rect,
                fillColor,
                borderColor,
                image,
                text,
                font,
                drawArrow,
                style == ComboDrawStyle.Disabled,
                Alignment
                );


        }

        /// <summary>
        /// Extension that paints a gradient, fully bordered button background for the given state.
        /// Normal and Disabled return at once, leaving whatever is already on the surface.
        /// </summary>
        public static void DrawToolBackground(this Graphics dc, Rectangle Rect, ToolDrawStyle State)
        {
            if (State == ToolDrawStyle.Normal || State == ToolDrawStyle.Disabled)
                return;

            GradientItemColors colors;
            switch (State)
            {
                case ToolDrawStyle.Hilight:
                    colors = PlasticGradientRenderer.ColorsSelected;
                    break;

                case ToolDrawStyle.Pressed:
                    colors = PlasticGradientRenderer.ColorsPressed;
                    break;

                case ToolDrawStyle.Disabled:
                    colors = PlasticGradientRenderer.ColorsDisabled;
                    break;

                case ToolDrawStyle.Checked:
                    colors = PlasticGradientRenderer.ColorsChecked;
                    break;

                default:
                    // All of the various check state have a normal look.
                    colors = PlasticGradientRenderer.ColorsEnabledNormal;
                    break;
            }

            PlasticGradientRenderer.DrawGradientRectangle(dc, Rect, colors, ButtonBorders.Full);
        }

        /// <summary>
        /// The background appears only while the mouse is over the button, and the pressed look
        /// additionally needs isMousePressed. The glyph is drawn after the background so it sits on
        /// top.
        /// </summary>
        public static void DrawToolButton(this Graphics g, Rectangle rectButton, Image glyph, bool isMouseOver = false, bool isMousePressed = false)
        {
            if (isMouseOver)
            {
                if (isMousePressed)
                    DrawToolBackground(g, rectButton, ToolDrawStyle.Pressed);
                else
                    DrawToolBackground(g, rectButton, ToolDrawStyle.Hilight);
            }
            g.DrawImageCentered(glyph, rectButton);
        }

        /// <summary>
        /// The checks are ordered, and the first match wins. Disabled and read-only are tested
        /// first, but Selected still overrides them. Pressed needs the mouse over the item, and
        /// MouseOver beats Selected. For example, enabled with over and selected gives MouseOver,
        /// while disabled with selected gives Selected.
        /// </summary>
        public static ListItemStyle ItemStyleFromFlags(bool IsMouseOver, bool IsEnabled, bool IsPressed = false, bool IsSelected = false, bool IsReadOnly = false)
        {
            if (!IsEnabled)
            {
                if (IsSelected) return ListItemStyle.Selected;
                return ListItemStyle.Disabled;
            }
            if (IsReadOnly)
            {
                if (IsSelected) return ListItemStyle.Selected;
                return ListItemStyle.ReadOnly;
            }
            if (IsPressed && IsMouseOver)
                return ListItemStyle.Pressed;

            if (IsMouseOver)
                return ListItemStyle.MouseOver;

            if (IsSelected)
                return ListItemStyle.Selected;

            return ListItemStyle.Normal;
        }


        /// <summary>
        /// Uses the same precedence as StyleFromFlags, except that a selected row is mapped to the
        /// MouseOver look, so rows never use ComboFillSelected. Pressed wins even when the mouse is
        /// not over the row.
        /// </summary>
        public static ComboDrawStyle RowListStyleFromFlags(bool IsMouseOver, bool IsEnabled, bool IsPressed = false, bool IsSelected = false, bool IsReadOnly = false)
        {
            if (!IsEnabled)
            {
                return ComboDrawStyle.Disabled;
            }
            if (IsReadOnly)
            {
                return ComboDrawStyle.ReadOnly;
            }
            if (IsPressed)
                return ComboDrawStyle.Pressed;

            if (IsSelected)
                return ComboDrawStyle.MouseOver;

            if (IsMouseOver)
                return ComboDrawStyle.MouseOver;

            return ComboDrawStyle.Normal;
        }
        /// <summary>
        /// Precedence runs disabled, then read-only, then pressed, then selected, then mouse-over,
        /// then normal. Disabled and read-only hide every other flag, and selected beats
        /// mouse-over, so a hovered selected item keeps the Selected fill.
        /// </summary>
        public static ComboDrawStyle StyleFromFlags(bool IsMouseOver, bool IsEnabled, bool IsPressed = false, bool IsSelected = false, bool IsReadOnly = false)
        {
            if (!IsEnabled)
            {
                return ComboDrawStyle.Disabled;
            }
            if (IsReadOnly)
            {
                return ComboDrawStyle.ReadOnly;
            }
            if (IsPressed)
                return ComboDrawStyle.Pressed;

            if (IsSelected)
                return ComboDrawStyle.Selected;

            if (IsMouseOver)
                return ComboDrawStyle.MouseOver;

            return ComboDrawStyle.Normal;
        }
    }

    /// <summary>
    /// A painted rectangle with no window of its own. _region holds both its size and its position,
    /// and all the geometry properties read or write that one rectangle.
    /// </summary>
    public class GDIItem
    {
        public string Key { get; set; } = string.Empty;

        internal bool PointOnButton(Point location)
        {
            return _region.ContainsValid(location);
        }

        /// <summary>
        /// The base version paints only the hover or pressed background while mouseLocation is
        /// inside the region. Content drawing is left to subclasses.
        /// </summary>
        public virtual void Paint(Graphics g, Point mouseLocation, bool isMouseDown)
        {
            if (_region.ContainsValid(mouseLocation))
            {
                if (isMouseDown)
                    ControlRenderHelper.DrawToolBackground(g, _region, ControlRenderHelper.ToolDrawStyle.Pressed);
                else
                    ControlRenderHelper.DrawToolBackground(g, _region, ControlRenderHelper.ToolDrawStyle.Hilight);
            }
        }

        public virtual void Paint(Graphics g)
        {
        }

        /// <summary>
        /// Starts empty, so Width and Height must be set before PositionRelative gives a meaningful
        /// placement.
        /// </summary>
        protected Rectangle _region = Rectangle.Empty;

        /// <summary>
        /// Moves the region relative to a containing rectangle using its current width and height,
        /// without resizing it. A padY of -1 is a sentinel that copies padX. Centre alignments
        /// ignore the pad on their centred axis. For a (0,0,200,30) rectangle with a 20x16 region,
        /// TR and pad 4 give X = 200 - 20 - 4 = 176 and Y = 4. An unmatched alignment leaves the
        /// region where it was.
        /// </summary>
        public void PositionRelative(Rectangle rectangle, RectAlignment alignment, int padX = 4, int padY = (-1))
        {
            if (padY == (-1)) padY = padX;
            switch (alignment)
            {
                case RectAlignment.TL:
                    _region.X = rectangle.X + padX;
                    _region.Y = rectangle.Y + padY;
                    break;

                case RectAlignment.TC:
                    _region.X = rectangle.Center().X - (_region.Width / 2);
                    _region.Y = rectangle.Y + padY;
                    break;

                case RectAlignment.TR:
                    _region.X = rectangle.Right - (_region.Width) - padX;
                    _region.Y = rectangle.Y + padY;
                    break;

                case RectAlignment.CL:
                    _region.X = rectangle.X + padX;
                    _region.Y = rectangle.Center().Y - (_region.Height / 2);
                    break;

                case RectAlignment.CC:
                    _region.X = rectangle.Center().X - (_region.Width / 2);
                    _region.Y = rectangle.Center().Y - (_region.Height / 2);
                    break;

                case RectAlignment.CR:
                    _region.X = rectangle.Right - (_region.Width) - padX;
                    _region.Y = rectangle.Center().Y - (_region.Height / 2);
                    break;

                case RectAlignment.BL:
                    _region.X = rectangle.X + padX;
                    _region.Y = rectangle.Bottom - _region.Height - padY;
                    break;

                case RectAlignment.BC:
                    _region.X = rectangle.Center().X - (_region.Width / 2);
                    _region.Y = rectangle.Bottom - _region.Height - padY;
                    break;

                case RectAlignment.BR:
                    _region.X = rectangle.Right - (_region.Width) - padX;
                    _region.Y = rectangle.Bottom - _region.Height - padY;
                    break;
            }
        }

        /// <summary>
        /// Treats pt as an anchor that the region is placed beside. TL puts the region below and to
        /// the right of the point, and BR puts it above and to the left. For pt (100,50), a 20x16
        /// region, BR and pad 4 give X = 76 and Y = 30. The same -1 sentinel makes padY equal padX.
        /// </summary>
        public void PositionRelative(Point pt, RectAlignment alignment, int padX = 4, int padY = (-1))
        {
            if (padY == (-1)) padY = padX;

            switch (alignment)
            {
                case RectAlignment.TL:
                    _region.X = pt.X + padX;
                    _region.Y = pt.Y + padY;
                    break;

                case RectAlignment.TC:
                    _region.X = pt.X - (_region.Width / 2);
                    _region.Y = pt.Y + padY;
                    break;

                case RectAlignment.TR:
                    _region.X = pt.X - (_region.Width) - padX;
                    _region.Y = pt.Y + padY;
                    break;

                case RectAlignment.CL:
                    _region.X = pt.X + padX;
                    _region.Y = pt.Y - (_region.Height / 2);
                    break;

                case RectAlignment.CC:
                    _region.Y = pt.Y - (_region.Height / 2);
                    _region.X = pt.X - (_region.Width / 2);
                    break;

                case RectAlignment.CR:
                    _region.X = pt.X - (_region.Width) - padX;
                    _region.Y = pt.Y - (_region.Height / 2);
                    break;

                case RectAlignment.BL:
                    _region.X = pt.X + padX;
                    _region.Y = pt.Y - _region.Height - padY;
                    break;

                case RectAlignment.BC:
                    _region.X = pt.X - (_region.Width / 2);
                    _region.Y = pt.Y - _region.Height - padY;
                    break;

                case RectAlignment.BR:
                    _region.X = pt.X - (_region.Width) - padX;
                    _region.Y = pt.Y - _region.Height - padY;
                    break;
            }
        }

        /// <summary>
        /// Left and X, and Top and Y, are aliases. Setting them moves the region without resizing
        /// it, while Right and Bottom are read-only and follow from position plus size.
        /// </summary>
        public int Height { get { return _region.Height; } set { _region.Height = value; } }
        public int Left { get { return _region.X; } set { _region.X = value; } }
        public int Right { get { return _region.Right; } }
        public int Bottom { get { return _region.Bottom; } }

        public Rectangle Region { get => _region; set => _region = value; }

        public bool ContainsValid(Point pt)
        {
            return _region.ContainsValid(pt);
        }
        public int Top { get { return _region.Y; } set { _region.Y = value; } }

        public int Width { get { return _region.Width; } set { _region.Width = value; } }

        public int X { get { return _region.X; } set { _region.X = value; } }

        public int Y { get { return _region.Y; } set { _region.Y = value; } }

        /// <summary>
        /// The float coordinates are truncated toward zero by the casts, so (10.9, -0.5) is tested
        /// as (10, 0).
        /// </summary>
        internal bool IsMouseOver(PointF _ptMouse)
        {
            return _region.ContainsValid(new Point((int)_ptMouse.X, (int)_ptMouse.Y));
        }
        internal bool IsMouseOver(Point _ptMouse)
        {
            return _region.ContainsValid(_ptMouse);
        }

        public Point TR => _region.TR();
        public Point TL => _region.TL();
        public Point BR => _region.BR();
        public Point BL => _region.BL();
    }

    /// <summary>
    /// A GDIItem that paints an image, text or both. When Checked is set, it shows either
    /// CheckedImage or a highlight background.
    /// </summary>
    public class GDIButton : GDIItem
    {
        public bool Checked { get; set; }
        public Image CheckedImage { get; set; }
        public Font Font { get; set; }

        public Image Image { get; set; }

        public string Text { get; set; } = string.Empty;

        /// <summary>
        /// Setting Size resizes the region in place and keeps its X and Y.
        /// </summary>
        public Size Size { get => _region.Size; set { _region.Size = value; } }

        /// <summary>
        /// Font stays null unless one is passed. AutoSize then ignores the text, and Paint falls
        /// back to the shared UI font.
        /// </summary>
        public GDIButton(Image image = null, string text = "", Font font = null)
        {
            Image = image;
            Text = text;
            if (font != null) Font = font;
        }

        /// <summary>
        /// Width is 2*PAD plus the image width plus the measured text width, plus a PAD gap when
        /// both are present. Height is the taller of the two plus 2*PAD. With PAD 2, a 16x16 image
        /// and text measuring 40.3x14.2, the result is 4+16+40+2 = 62 wide and 16+4 = 20 high. Text
        /// is measured only when Font is set, using a Graphics created from handle and disposed
        /// afterwards.
        /// </summary>
        public void AutoSize(IntPtr handle, int PAD = 2)
        {
            Size TotalSize = new Size(PAD * 2, 0);
            if (Image != null)
            {
                TotalSize.Width += Image.Width;
                if (Image.Height > TotalSize.Height)
                    TotalSize.Height = Image.Height;
            }
            if (!string.IsNullOrEmpty(Text) && Font != null)
            {
                using (var g = Graphics.FromHwnd(handle))
                {
                    SizeF Size = g.MeasureString(Text, Font);
                    TotalSize.Width += (int)Size.Width;
                    if (Image != null) TotalSize.Width += PAD;
                    if (Size.Height > TotalSize.Height)
                        TotalSize.Height = (int)Size.Height;
                }
            }
            _region.Width = TotalSize.Width;
            _region.Height = TotalSize.Height + PAD * 2;
        }

        /// <summary>
        /// The hover or pressed background takes precedence. Away from the mouse, a checked button
        /// with no CheckedImage shows the highlight instead. An image alone is centred, while image
        /// and text put the glyph at the left with the text after it. Text alone is centred both
        /// ways, and with neither only the background is drawn.
        /// </summary>
        public override void Paint(Graphics g, Point mouseLocation, bool isMouseDown)
        {
            using (var sf = new StringFormat())
            {
                sf.LineAlignment = StringAlignment.Center;

                if (_region.ContainsValid(mouseLocation))
                {
                    if (isMouseDown)
                        ControlRenderHelper.DrawToolBackground(g, _region, ControlRenderHelper.ToolDrawStyle.Pressed);
                    else
                        ControlRenderHelper.DrawToolBackground(g, _region, ControlRenderHelper.ToolDrawStyle.Hilight);
                }
                else
                {
                    if (Checked && CheckedImage == null)
                        ControlRenderHelper.DrawToolBackground(g, _region, ControlRenderHelper.ToolDrawStyle.Hilight);
                }

                if (Image != null)
                {
                    // Draw Image
                    Image glyph = Image;
                    // When a CheckedImage exists it replaces the normal image, and that swap is
                    // the only sign of the checked state for such buttons.
                    if (Checked && CheckedImage != null)
                        glyph = CheckedImage;

                    if (string.IsNullOrEmpty(Text))
                    {
                        g.DrawImageCentered(glyph, _region);
                        return;
                    }
                    g.DrawImageCenterLeft(glyph, _region, 0);

                    var r = Region.NudgeLeftSide(glyph.Width + 2);
                    // The default near alignment of the StringFormat keeps the text left-aligned
                    // next to the glyph, vertically centred.
                    g.DrawString(Text, Font ?? StandardUI.StandardUIFont, Brushes.Black, r, sf);
                    return;
                }
                if (!string.IsNullOrEmpty(Text))
                {
                    sf.Alignment = StringAlignment.Center;
                    g.DrawString(Text,
                      Font ?? StandardUI.StandardUIFont,
                      Brushes.Black, Region, sf);

                    return;
                }
            }
        }
    }

    /// <summary>
    /// A list of painted items with linear lookups. Each lookup returns the first match in list
    /// order, or null when nothing matches.
    /// </summary>
    public class GDIList : List<GDIItem>
    {
        /// <summary>
        /// Keys default to the empty string, so buttons added without a key all share it, and
        /// GetItem("") returns the earliest of them.
        /// </summary>
        public GDIButton AddButton(Image image = null, string text = "", string key = "", Font font = null)
        {
            var btn = new GDIButton(image, text);
            btn.Key = key;
            if (font != null) btn.Font = font;
            Add(btn);
            return btn;
        }

        /// <summary>
        /// Searches only the GDIButton entries, so a non-button item with the same key is skipped.
        /// </summary>
        public GDIButton GetButton(string key)
        {
            foreach (var item in Buttons)
                if (item.Key == key)
                    return item;
            return null;
        }

        public GDIItem GetItem(string key)
        {
            foreach (var item in this)
                if (item.Key == key)
                    return item;
            return null;
        }

        /// <summary>
        /// If regions overlap, the item added earliest wins.
        /// </summary>
        public GDIItem ItemAtPoint(Point pt)
        {
            foreach (var item in this)
                if (item.Region.ContainsValid(pt))
                    return item;
            return null;
        }

        /// <summary>
        /// An iterator over the live list, yielding only GDIButton entries. Adding or removing
        /// items while it is being enumerated makes List&lt;T&gt; throw InvalidOperationException.
        /// </summary>
        public IEnumerable<GDIButton> Buttons
        {
            get
            {
                foreach (GDIItem item in this)
                    if (item is GDIButton)
                    {
                        yield return (GDIButton)item;
                    }
            }
        }
    }

    /// <summary>
    /// Public static fields rather than readonly ones, so assigning one changes the colour for
    /// every later draw. GetColorFromStyle reads them afresh on each call.
    /// </summary>
    public static class StandardColors
    {
        public static Color FormPageHeader = Color.FromArgb(242, 242, 242);

        public static Color FormPageBackground = Color.FromArgb(253, 253, 253);


        public static Color ToolFillNormal = Color.FromArgb(235, 235, 235);
        public static Color ToolFillMouseOver = Color.Gold;
        public static Color ToolFillPressed = Color.Orange;
        public static Color ToolFillSelected = Color.FromArgb(255, 216, 108);
        public static Color ToolFillDisabled = Color.FromArgb(230, 230, 230);
        public static Color ToolFillReadOnly = Color.WhiteSmoke;

        public static Color ColorSpinnerFill = Color.FromArgb(250, 250, 250);

        public static Color ComboFillNormal = Color.FromArgb(235, 235, 235);
        public static Color ComboFillNormalText = Color.White;
        public static Color ComboFillMouseOver = Color.FromArgb(229, 241, 251);
        public static Color ComboFillPressed = Color.FromArgb(204, 228, 247);
        public static Color ComboFillSelected = Color.FromArgb(255, 216, 108);
        public static Color ComboFillDisabled = Color.FromArgb(230, 230, 230);

        public static Color ComboFillReadOnly = Color.White;

        public static Color ComboBorderNormal = Color.FromArgb(122, 122, 122);
        public static Color ComboBorderMouseOver = Color.FromArgb(0, 120, 215);
        public static Color ComboBorderReadOnly = Color.Silver;

        public static Color ListItemBorderNormal = Color.Gray;
        public static Color ListItemBorderMouseOver = Color.FromArgb(0, 120, 215);

        public static Color ListItemFillNormal = Color.Gainsboro;
        public static Color ListItemFillNormal2 = Color.WhiteSmoke;
        public static Color ListItemFillReadOnly = Color.WhiteSmoke;
        public static Color ListItemFillMouseOver = Color.FromArgb(255, 248, 181);
        public static Color ListItemFillPressed = Color.FromArgb(255, 216, 108);
        public static Color ListItemFillSelected = Color.FromArgb(204, 228, 247);
        public static Color ListItemFillDisabled = Color.FromArgb(230, 230, 230);

        public static Color GnattToday = Color.AliceBlue;
        public static Color GnattWeekend = Color.FromArgb(240, 240, 240);
        public static Color GnattWeekDay = Color.White;

    }

    /// <summary>
    /// Border and top and bottom gradient colours for three button states: normal, mouse-over and
    /// mouse-down.
    /// </summary>
    static class UIPalette
    {
        public static Color ButtonMouseDownBorder = Color.DimGray;
        public static Color ButtonMouseDownFillGradientBottom = Color.FromArgb(235, 203, 105);
        public static Color ButtonMouseDownFillGradientTop = Color.FromArgb(255, 244, 128);

        public static Color ButtonMouseOverBorder = Color.DimGray;
        public static Color ButtonMouseOverFillGradientBottom = Color.FromArgb(255, 225, 137);
        public static Color ButtonMouseOverFillGradientTop = Color.FromArgb(255, 250, 223);

        public static Color ButtonNormalBorder = Color.DimGray;
        public static Color ButtonNormalFillGradientBottom = Color.FromArgb(217, 217, 217);
        public static Color ButtonNormalFillGradientTop = Color.FromArgb(246, 246, 246);
    }




    /// <summary>
    /// Shared fonts are created on first access and cached for the life of the process. Callers
    /// must not dispose the cached fonts, or later draws that fall back to them will fail.
    /// </summary>
    public static class StandardUI
    {
        static private Font _standardFont;
        static private Font _standardFontBold;

        public static Font StandardUIFont
        {
            get
            {
                if (_standardFont == null)
                    _standardFont = GetStandardFont();
                return _standardFont;
            }
        }

        public static Font StandardUIFontBold
        {
            get
            {
                if (_standardFontBold == null)
                    _standardFontBold = GetStandardFont(FontStyle.Bold);
                return _standardFontBold;
            }
        }


        /// <summary>
        /// Each call returns a new Font in a fixed family, 9pt regular by default, and the caller
        /// owns and disposes it.
        /// </summary>
        public static Font GetStandardFont(FontStyle style = FontStyle.Regular, float size = 9F)
        {
            return new Font("Tahoma", size, style);
        }
    }

}
