using System.Drawing.Drawing2D;
using System.Reflection;
using SYTAREX.UI.Popups;

namespace SYTAREX.UI.Extensions
{
    /// <summary>
    /// Drawing, geometry and control helpers the controls share.
    /// </summary>
    public static class UIExtensions
    {
        #region Graphics

        /// <summary>
        /// Fills a rectangle with rounded corners (radius 0 is square) and outlines it; an empty
        /// colour skips that part.
        /// </summary>
        public static void DrawBox(this Graphics g, RectangleF rect, Color fill, Color border, float radius = 0, float width = 1)
        {
            using (var pen = border.IsEmpty ? null : new Pen(border, width))
                DrawBox(g, rect, fill, fill, pen, radius, 90);
        }

        public static void DrawBox(this Graphics g, Rectangle rect, Color fill, Color border, float radius = 0, float width = 1)
            => DrawBox(g, (RectangleF)rect, fill, border, radius, width);

        public static void DrawBox(this Graphics g, Rectangle rect, Color fill)
            => DrawBox(g, (RectangleF)rect, fill, Color.Empty);

        public static void DrawBox(this Graphics g, Rectangle rect, Color fill, Pen border, float radius = 0)
            => DrawBox(g, rect, fill, fill, border, radius, 90);

        /// <summary>
        /// Fills with a gradient from fill to fill2 at the given angle.
        /// </summary>
        public static void DrawBox(this Graphics g, Rectangle rect, Color fill, Color fill2, Color border, float radius, float angle, float width)
        {
            using (var pen = border.IsEmpty ? null : new Pen(border, width))
                DrawBox(g, rect, fill, fill2, pen, radius, angle);
        }

        static void DrawBox(Graphics g, RectangleF rect, Color fill, Color fill2, Pen border, float radius, float angle)
        {
            if (rect.Width <= 0 || rect.Height <= 0)
                return;
            using (var path = radius > 0 ? GraphicsHelper.GetRoundedRect(rect, radius) : null)
            {
                if (!fill.IsEmpty)
                {
                    using (Brush brush = fill2 == fill ? (Brush)new SolidBrush(fill) : new LinearGradientBrush(rect, fill, fill2.IsEmpty ? fill : fill2, angle))
                    {
                        if (path != null) g.FillPath(brush, path);
                        else g.FillRectangle(brush, rect);
                    }
                }
                if (border != null)
                {
                    if (path != null) g.DrawPath(border, path);
                    else g.DrawRectangle(border, rect.X, rect.Y, rect.Width, rect.Height);
                }
            }
        }

        public static void DrawImageCentered(this Graphics g, Image image, Rectangle rect)
        {
            if (image != null)
                g.DrawImage(image, rect.X + (rect.Width - image.Width) / 2, rect.Y + (rect.Height - image.Height) / 2, image.Width, image.Height);
        }

        /// <summary>
        /// Draws the image at the left of rect, offset pixels in, centred vertically.
        /// </summary>
        public static void DrawImageCenterLeft(this Graphics g, Image image, Rectangle rect, int offset = 0)
        {
            if (image != null)
                g.DrawImage(image, rect.X + offset, rect.Y + (rect.Height - image.Height) / 2, image.Width, image.Height);
        }

        public static void DrawDisabledImageCenterLeft(this Graphics g, Image image, Rectangle rect)
        {
            if (image != null)
                ControlPaint.DrawImageDisabled(g, image, rect.X, rect.Y + (rect.Height - image.Height) / 2, Color.Transparent);
        }

        public static void DrawLeft(this Graphics g, Pen pen, Rectangle rect) => g.DrawLine(pen, rect.Left, rect.Top, rect.Left, rect.Bottom);
        public static void DrawRight(this Graphics g, Pen pen, Rectangle rect) => g.DrawLine(pen, rect.Right, rect.Top, rect.Right, rect.Bottom);
        public static void DrawTop(this Graphics g, Pen pen, Rectangle rect) => g.DrawLine(pen, rect.Left, rect.Top, rect.Right, rect.Top);
        public static void DrawBottom(this Graphics g, Pen pen, Rectangle rect) => g.DrawLine(pen, rect.Left, rect.Bottom, rect.Right, rect.Bottom);

        public static void SetAlignment(this StringFormat format, DataGridViewContentAlignment alignment)
        {
            string name = alignment.ToString();
            format.Alignment = name.EndsWith("Left") ? StringAlignment.Near : name.EndsWith("Right") ? StringAlignment.Far : StringAlignment.Center;
            format.LineAlignment = name.StartsWith("Top") ? StringAlignment.Near : name.StartsWith("Bottom") ? StringAlignment.Far : StringAlignment.Center;
        }

        public static Rectangle GetRectBounds(this Bitmap bitmap) => new Rectangle(Point.Empty, bitmap.Size);

        #endregion

        #region Geometry

        /// <summary>
        /// False for an empty rectangle, otherwise Contains.
        /// </summary>
        public static bool ContainsValid(this Rectangle rect, Point pt) => !rect.IsEmpty && rect.Contains(pt);

        /// <summary>
        /// Moves the left side right by amount, keeping the right side.
        /// </summary>
        public static Rectangle NudgeLeftSide(this Rectangle rect, int amount) => Rectangle.FromLTRB(rect.Left + amount, rect.Top, rect.Right, rect.Bottom);

        /// <summary>
        /// Moves the top down by amount, keeping the bottom.
        /// </summary>
        public static Rectangle NudgeTopDown(this Rectangle rect, int amount) => Rectangle.FromLTRB(rect.Left, rect.Top + amount, rect.Right, rect.Bottom);

        public static Point Center(this Rectangle rect) => new Point(rect.X + rect.Width / 2, rect.Y + rect.Height / 2);
        public static PointF Center(this RectangleF rect) => new PointF(rect.X + rect.Width / 2, rect.Y + rect.Height / 2);
        public static Point TL(this Rectangle rect) => rect.Location;
        public static Point TR(this Rectangle rect) => new Point(rect.Right, rect.Top);
        public static Point BL(this Rectangle rect) => new Point(rect.Left, rect.Bottom);
        public static Point BR(this Rectangle rect) => new Point(rect.Right, rect.Bottom);

        /// <summary>
        /// Half the width: the radius of the circle the rectangle bounds.
        /// </summary>
        public static float Radius(this RectangleF rect) => rect.Width / 2;

        public static RectangleF MoveCenterTo(this RectangleF rect, PointF center) => new RectangleF(center.X - rect.Width / 2, center.Y - rect.Height / 2, rect.Width, rect.Height);

        public static Rectangle ToRectangle(this RectangleF rect) => Rectangle.Round(rect);

        public static float Distance(this Point from, Point to) => ((PointF)from).Distance(to);

        public static float Distance(this PointF from, PointF to) => (float)Math.Sqrt((to.X - from.X) * (to.X - from.X) + (to.Y - from.Y) * (to.Y - from.Y));

        /// <summary>
        /// The point at distance and angle (degrees, counter-clockwise from the right, screen y down).
        /// </summary>
        public static PointF Project(this PointF from, float distance, float angle)
        {
            double radians = angle * Math.PI / 180;
            return new PointF(from.X + (float)(distance * Math.Cos(radians)), from.Y - (float)(distance * Math.Sin(radians)));
        }

        /// <summary>
        /// The angle of to as seen from from, the inverse of Project: 0 to 360 degrees.
        /// </summary>
        public static float Angle(this PointF from, PointF to)
        {
            float angle = (float)(Math.Atan2(from.Y - to.Y, to.X - from.X) * 180 / Math.PI);
            return angle < 0 ? angle + 360 : angle;
        }

        #endregion

        #region Controls

        /// <summary>
        /// True while the control or one of its parents is sited in a designer.
        /// </summary>
        public static bool IsDesignerHosted(this Control control)
        {
            for (Control c = control; c != null; c = c.Parent)
                if (c.Site != null && c.Site.DesignMode)
                    return true;
            return false;
        }

        public static Point GetBL(this Control control) => new Point(0, control.Height);
        public static Point GetBLScreen(this Control control) => control.PointToScreen(control.GetBL());
        public static Point GetTLScreen(this Control control) => control.PointToScreen(Point.Empty);

        /// <summary>
        /// The first ToolStrip among the control's children.
        /// </summary>
        public static ToolStrip FindToolStrip(this Control control) => control.Controls.OfType<ToolStrip>().FirstOrDefault();

        /// <summary>
        /// Tells the Popup the control is in to stay open (or to close normally again).
        /// </summary>
        public static void KeepParentPopupOpen(this Control control, bool keepOpen = true)
        {
            for (Control c = control.Parent; c != null; c = c.Parent)
                if (c is Popup popup)
                {
                    popup.KeepOpen = keepOpen;
                    return;
                }
        }

        public static void MoveCursorToEnd(this TextBox textBox) => textBox.Select(textBox.TextLength, 0);

        public static void CenterInParentHorizontal(this Control control)
        {
            if (control.Parent != null)
                control.Left = (control.Parent.ClientSize.Width - control.Width) / 2;
        }

        public static void AlignToLeftOf(this Control control, Control other, int gap = 0) => control.Left = other.Left - control.Width - gap;

        public static void AlignToRightOf(this Control control, Control other, int gap = 0) => control.Left = other.Right + gap;

        public static bool HasChildren(this TreeNode node) => node.Nodes.Count > 0;

        public static bool CanMoveUp(this TreeNode node) => node.PrevNode != null;

        public static bool CanMoveDown(this TreeNode node) => node.NextNode != null;

        #endregion

        #region Assembly

        public static string GetProductName(this Assembly assembly) => assembly.GetCustomAttribute<AssemblyProductAttribute>()?.Product ?? assembly.GetName().Name;

        public static string GetProductVersion(this Assembly assembly) => assembly.GetCustomAttribute<AssemblyInformationalVersionAttribute>()?.InformationalVersion ?? assembly.GetName().Version.ToString();

        #endregion
    }
}
