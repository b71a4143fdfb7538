/*
 * Turns each drawing record, read from a raw pointer into its structure, into device-space
 * geometry. While klb() is true the geometry is appended to the path kkx(); otherwise it is drawn
 * through GetSource(), with kkv() for fills and kkw() for outlines. Before any draw, kal is asked
 * whether the shape's box is hidden, but only when kam() is above zero, and a hit skips the draw.
 * Every draw is bracketed: arrays from ovz (when clipEnabled) and antg (when anti() is above zero)
 * go to ReleaseSegments and ReleaseBlocks before it, and null goes to both after it. Arc and path
 * records also repeat their call on the native context from kkp(), so its path and current
 * position follow the record stream.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Security;

internal sealed partial class EmfRecordPlayer : MetafileRenderer
{
    /// <summary>
    /// Fills and then outlines one rectangle record. Fill and outline each get their own hidden
    /// test and their own bracket. Only the fill is subject to the full-surface test and the size
    /// trim. In path mode the rectangle is appended to kkx() and nothing is drawn.
    /// </summary>
    private void PlayRectangle(IntPtr recordPointer)
    {
        BoundingBoxInfo boxRecord = (BoundingBoxInfo)this.ReadStructure(recordPointer, typeof(BoundingBoxInfo));
        // Device-space box used for drawing and hidden tests. The full-surface test below compares
        // the record's own logical box instead.
        RectangleF rectangleF = this.ToDeviceRectangle((RectangleF)boxRecord.rclBox);
        // While klb() is true a path is being collected, so the rectangle joins kkx() and the
        // method returns before any fill or outline.
        if (this.GetDeviceContext().klb())
        {
            this.GetDeviceContext().kkx().AddRectangle(rectangleF);
            return;
        }
        if (this.GetDeviceContext().kkv() != null)
        {
            RectangleF fillRectangle = rectangleF;
            // A non-negative __n8b786f6c02bd8b8ab83cb9ed() turns on trimming of the fill. Zero
            // selects the default 0.95, any positive value is used as is, and a negative value
            // skips trimming.
            if (this.renderContext != null && (double)this.renderContext.__n8b786f6c02bd8b8ab83cb9ed() >= 0.0)
            {
                float num = 0.95f;
                if (this.renderContext.__n8b786f6c02bd8b8ab83cb9ed() > 0f)
                {
                    num = this.renderContext.__n8b786f6c02bd8b8ab83cb9ed();
                }
                // Both sides must exceed the trim, so a tiny rectangle keeps its size instead of
                // reaching zero or below. A 100 by 50 box with the default becomes 99.05 by 49.05
                // at the same top-left corner. Only the fill copy is replaced, so the outline
                // below keeps the untrimmed size.
                if (rectangleF.Width > num && rectangleF.Height > num)
                {
                    fillRectangle = new RectangleF(rectangleF.Left, rectangleF.Top, rectangleF.Width - num, rectangleF.Height - num);
                }
            }
            // The fill call takes a list of rectangles, so the single box is wrapped in a
            // one-element array.
            RectangleF[] array = new RectangleF[]
            {
                fillRectangle
            };
            // flag is true when there is no render context or its __nd0d88046146360e71ae685ad()
            // allows full-size shapes. flag2 becomes true when the logical box has exactly the
            // size of the surface it would cover.
            bool flag = this.renderContext == null || this.renderContext.__nd0d88046146360e71ae685ad();
            bool flag2 = false;
            if (this.clipEnabled)
            {
                // With clipping on, the surface size is jxh of the render context's object. Both
                // sides are compared as int, so any fraction is dropped before the match.
                if (this.renderContext.__n7d1a76e8d21e7eb822a2bbf9() != null && (int)boxRecord.rclBox.Width == this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxh.Width && (int)boxRecord.rclBox.Height == this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxh.Height)
                {
                    flag2 = true;
                }
            }
            else
            {
                // Without clipping, the size comes from the primary layer's asxa() surface, and
                // only when the source is a LayeredGraphics. Any other source leaves flag2 false.
                LayeredGraphics layered = this.GetSource() as LayeredGraphics;
                if (layered != null && layered.GetPrimary().asxa() != null && (int)boxRecord.rclBox.Width == (int)layered.GetPrimary().asxa().GetSize().Width && (int)boxRecord.rclBox.Height == (int)layered.GetPrimary().asxa().GetSize().Height)
                {
                    flag2 = true;
                }
            }
            // This condition equals flag || !flag2. A rectangle the size of the whole surface is
            // filled only when flag allows it; any other rectangle is always filled.
            if (flag || (!flag && !flag2))
            {
                RectangleF rectangleF2 = array[0];
                bool flag3 = false;
                // kal is consulted only when kam() reports at least one entry. Its Y argument is
                // shifted by __n6cb1bbe37574bdd0fefa0ae4(), the offset every test in this class
                // adds to device Y. A true result means the rectangle is hidden and is not filled.
                if (this.renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
                {
                    flag3 = this.renderContext.__n846a445fc3a7e322428d606d().kal((double)rectangleF2.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + rectangleF2.Y), (double)rectangleF2.Width, (double)rectangleF2.Height);
                }
                if (!flag3)
                {
                    // The array ovz builds from the shifted top, jxi and the height goes to
                    // ReleaseSegments before the draw. ReleaseSegments(null) after the draw uses
                    // the same clipEnabled test, so the two calls stay paired.
                    if (this.clipEnabled)
                    {
                        LayoutNode[] gradientPatternEtoIs = this.renderContext.__n74fadf1ec4fb19aafb73b504().ovz((double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + array[0].Y), this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)array[0].Height);
                        this.ReleaseSegments(gradientPatternEtoIs);
                    }
                    // antg receives the whole shifted box, while ovz above receives only the
                    // vertical span.
                    if (this.renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                    {
                        ViewportCell[] softMaskRectangle = this.renderContext.__n7b32447f1fc0fcc88c5ff95b().antg(this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)array[0].X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + array[0].Y), (double)array[0].Width, (double)array[0].Height);
                        this.ReleaseBlocks(softMaskRectangle);
                    }
                    this.GetSource().__nafe1a1088dec31100418974f(this.GetDeviceContext().kkv(), array);
                    if (this.clipEnabled)
                    {
                        this.ReleaseSegments(null);
                    }
                    // ReleaseBlocks(null) is unconditional, so it also runs when antg was never
                    // called for this rectangle.
                    this.ReleaseBlocks(null);
                }
            }
        }
        // The outline branch has no full-surface test, so the outline of a whole-surface rectangle
        // is still drawn unless kal reports it hidden.
        if (this.GetDeviceContext().kkw() != null)
        {
            // A separate one-element array holding the untrimmed rectangle is passed to the
            // outline call.
            RectangleF[] array2 = new RectangleF[]
            {
                rectangleF
            };
            RectangleF rectangleF3 = rectangleF;
            bool flag4 = false;
            if (this.renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
            {
                flag4 = this.renderContext.__n846a445fc3a7e322428d606d().kal((double)rectangleF3.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + rectangleF3.Y), (double)rectangleF3.Width, (double)rectangleF3.Height);
            }
            if (!flag4)
            {
                if (this.clipEnabled)
                {
                    LayoutNode[] gradientPatternEtoIs2 = this.renderContext.__n74fadf1ec4fb19aafb73b504().ovz((double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + rectangleF.Y), this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)rectangleF.Height);
                    this.ReleaseSegments(gradientPatternEtoIs2);
                }
                if (this.renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                {
                    ViewportCell[] softMaskRectangle2 = this.renderContext.__n7b32447f1fc0fcc88c5ff95b().antg(this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)rectangleF3.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + rectangleF3.Y), (double)rectangleF3.Width, (double)rectangleF3.Height);
                    this.ReleaseBlocks(softMaskRectangle2);
                }
                this.GetSource().__nafe1a1088dec31100418974f(this.GetDeviceContext().kkw(), array2);
                if (this.clipEnabled)
                {
                    this.ReleaseSegments(null);
                }
                this.ReleaseBlocks(null);
            }
        }
    }

    /// <summary>
    /// Builds a rounded rectangle as one GraphicsPath of four edges and four quarter arcs. The path
    /// is appended to kkx() in path mode. Otherwise it is filled with kkv() and outlined with
    /// kkw(), whichever exist, after a single hidden test on its transformed bounds.
    /// </summary>
    private void PlayRoundRect(IntPtr recordPointer)
    {
        RoundRectInfo roundRect = (RoundRectInfo)this.ReadStructure(recordPointer, typeof(RoundRectInfo));
        // szlCorner holds the full width and height of a corner ellipse, so the straight edges are
        // inset by half of each. A 0,0,100,60 box with a 20 by 10 corner at unit scale gives
        // insets of 10 across and 5 down, and each arc uses a 20 by 10 box.
        float num = (float)roundRect.szlCorner.cx / 2f;
        float num2 = (float)roundRect.szlCorner.cy / 2f;
        RectangleF rectangleFloat = (RectangleF)roundRect.rclBox;
        GraphicsPath graphicsPath = new GraphicsPath();
        // The half sizes and the box all go through the same device mapping, so edges and arcs
        // meet after scaling.
        num = this.DeviceWidth(num);
        num2 = this.DeviceHeight(num2);
        rectangleFloat = this.ToDeviceRectangle(rectangleFloat);
        float x = rectangleFloat.X;
        float num3 = rectangleFloat.Bottom - num2;
        float x2 = x;
        float num4 = rectangleFloat.Y + num2;
        // The outline starts on the left edge going up, then runs clockwise on screen: top-left
        // arc from 180 degrees, top edge, top-right arc, right edge going down, bottom-right arc,
        // bottom edge going left, and bottom-left arc. GraphicsPath joins each added segment to
        // the previous end, so the result is one continuous figure.
        graphicsPath.AddLine(x, num3, x2, num4);
        float startAngle = 180f;
        float sweepAngle = 90f;
        RectangleF empty = RectangleF.Empty;
        empty.Location = rectangleFloat.Location;
        // The arc box has the full corner size, not the halves. It is moved into each corner by
        // setting its X and Y before each AddArc.
        empty.Width = this.DeviceWidth((float)roundRect.szlCorner.cx);
        empty.Height = this.DeviceHeight((float)roundRect.szlCorner.cy);
        graphicsPath.AddArc(empty, startAngle, sweepAngle);
        x = rectangleFloat.X + num;
        num3 = rectangleFloat.Y;
        x2 = rectangleFloat.Right - num;
        num4 = num3;
        graphicsPath.AddLine(x, num3, x2, num4);
        startAngle = -90f;
        sweepAngle = 90f;
        // -90 points the same way as 270, so this arc sweeps from the top of its box to the right
        // side.
        empty.X = rectangleFloat.Right - empty.Width;
        empty.Y = rectangleFloat.Y;
        graphicsPath.AddArc(empty, startAngle, sweepAngle);
        x = rectangleFloat.Right;
        num3 = rectangleFloat.Y + num2;
        x2 = x;
        num4 = rectangleFloat.Bottom - num2;
        graphicsPath.AddLine(x, num3, x2, num4);
        startAngle = 0f;
        sweepAngle = 90f;
        empty.X = rectangleFloat.Right - empty.Width;
        empty.Y = rectangleFloat.Bottom - empty.Height;
        graphicsPath.AddArc(empty, startAngle, sweepAngle);
        x = rectangleFloat.Right - num;
        num3 = rectangleFloat.Bottom;
        x2 = rectangleFloat.X + num;
        num4 = num3;
        graphicsPath.AddLine(x, num3, x2, num4);
        startAngle = 90f;
        sweepAngle = 90f;
        empty.X = rectangleFloat.X;
        empty.Y = rectangleFloat.Bottom - empty.Height;
        graphicsPath.AddArc(empty, startAngle, sweepAngle);
        // The path is added with connect set to false, so its first figure is not joined to the
        // last point already in kkx().
        if (this.GetDeviceContext().klb())
        {
            this.GetDeviceContext().kkx().AddPath(graphicsPath, false);
        }
        else
        {
            // Bounds are taken through the current Graphics transform. The hidden test and
            // brackets therefore use transformed coordinates, unlike PlayRectangle, which uses the
            // plain device box.
            RectangleF bounds = graphicsPath.GetBounds(this.GetGraphics().Transform);
            bool flag = false;
            if (this.renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
            {
                flag = this.renderContext.__n846a445fc3a7e322428d606d().kal((double)bounds.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y), (double)bounds.Width, (double)bounds.Height);
            }
            if (!flag)
            {
                if (this.clipEnabled)
                {
                    RectangleF bounds2 = graphicsPath.GetBounds(this.GetGraphics().Transform);
                    LayoutNode[] gradientPatternEtoIs = this.renderContext.__n74fadf1ec4fb19aafb73b504().ovz((double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds2.Y), this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)bounds2.Height);
                    this.ReleaseSegments(gradientPatternEtoIs);
                }
                if (this.renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                {
                    ViewportCell[] softMaskRectangle = this.renderContext.__n7b32447f1fc0fcc88c5ff95b().antg(this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)bounds.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y), (double)bounds.Width, (double)bounds.Height);
                    this.ReleaseBlocks(softMaskRectangle);
                }
                // Fill and outline share one hidden test and one bracket here, and there is no
                // full-surface test.
                if (this.GetDeviceContext().kkv() != null)
                {
                    // The same path object goes to both calls, so the fill and the outline use
                    // identical geometry.
                    this.GetSource().__nafe1a1088dec31100418974f(this.GetDeviceContext().kkv(), graphicsPath);
                }
                if (this.GetDeviceContext().kkw() != null)
                {
                    this.GetSource().__nafe1a1088dec31100418974f(this.GetDeviceContext().kkw(), graphicsPath);
                }
                if (this.clipEnabled)
                {
                    this.ReleaseSegments(null);
                }
                this.ReleaseBlocks(null);
            }
        }
        // The path is disposed on both branches; kkx() has already taken its figures through
        // AddPath.
        graphicsPath.Dispose();
    }

    /// <summary>
    /// Draws an arc record as a closed figure: the ellipse arc from the start point's angle to the
    /// end point's angle, plus the straight chord that CloseFigure adds between its ends.
    /// </summary>
    private void PlayArc2(IntPtr recordPointer)
    {
        ArcRecord arcRecord = (ArcRecord)this.ReadStructure(recordPointer, typeof(ArcRecord));
        RectangleF arcBox = this.ToDeviceRectangle((RectangleF)arcRecord.rclBox);
        // Centre of the device box. ComputeAngle measures the two record points about this centre,
        // in device space.
        float num = (arcBox.Left + arcBox.Right) / 2f;
        float num2 = (arcBox.Top + arcBox.Bottom) / 2f;
        PointF startPoint = this.ToDevicePoint((PointF)arcRecord.ptlStart);
        PointF endPoint = this.ToDevicePoint((PointF)arcRecord.ptlEnd);
        float num3 = this.ComputeAngle(num, num2, startPoint.X, startPoint.Y);
        float num4 = this.ComputeAngle(num, num2, endPoint.X, endPoint.Y);
        // The sweep is forced negative: end minus start, reduced by 360 when it is zero or
        // positive. Start 30 and end 120 give 90, then -270. Start 120 and end 30 give -90, which
        // is kept. Equal angles give -360, a full ellipse. GDI+ draws a negative sweep
        // counterclockwise.
        num4 -= num3;
        num4 = ((num4 < 0f) ? num4 : (num4 - 360f));
        GraphicsPath graphicsPath = new GraphicsPath();
        graphicsPath.AddArc(arcBox, num3, num4);
        // CloseFigure joins the arc's end back to its start with a straight line.
        graphicsPath.CloseFigure();
        if (this.GetDeviceContext().klb())
        {
            this.GetDeviceContext().kkx().AddPath(graphicsPath, false);
        }
        else
        {
            // The transformed path bounds feed both kal and antg; the clip step recomputes the
            // same bounds for ovz.
            RectangleF bounds = graphicsPath.GetBounds(this.GetGraphics().Transform);
            bool flag = false;
            if (this.renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
            {
                flag = this.renderContext.__n846a445fc3a7e322428d606d().kal((double)bounds.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y), (double)bounds.Width, (double)bounds.Height);
            }
            if (!flag)
            {
                if (this.clipEnabled)
                {
                    RectangleF bounds2 = graphicsPath.GetBounds(this.GetGraphics().Transform);
                    LayoutNode[] gradientPatternEtoIs = this.renderContext.__n74fadf1ec4fb19aafb73b504().ovz((double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds2.Y), this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)bounds2.Height);
                    this.ReleaseSegments(gradientPatternEtoIs);
                }
                if (this.renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                {
                    ViewportCell[] softMaskRectangle = this.renderContext.__n7b32447f1fc0fcc88c5ff95b().antg(this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)bounds.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y), (double)bounds.Width, (double)bounds.Height);
                    this.ReleaseBlocks(softMaskRectangle);
                }
                if (this.GetDeviceContext().kkv() != null)
                {
                    this.GetSource().__nafe1a1088dec31100418974f(this.GetDeviceContext().kkv(), graphicsPath);
                }
                if (this.GetDeviceContext().kkw() != null)
                {
                    this.GetSource().__nafe1a1088dec31100418974f(this.GetDeviceContext().kkw(), graphicsPath);
                }
                if (this.clipEnabled)
                {
                    this.ReleaseSegments(null);
                }
                this.ReleaseBlocks(null);
            }
        }
        graphicsPath.Dispose();
    }

    /// <summary>
    /// Draws a pie record from the truncated device box, using the same negative-sweep rule as
    /// PlayArc2. In path mode it only goes into kkx() through AddPie.
    /// </summary>
    private void PlayPie(IntPtr recordPointer)
    {
        ArcRecord arcRecord = (ArcRecord)this.ReadStructure(recordPointer, typeof(ArcRecord));
        // Rectangle.Truncate drops fractions from position and size, so the centre comes from
        // integer edges. For example, left 10 and right 15 give 12.5 through the float division.
        Rectangle rectangle = Rectangle.Truncate(this.ToDeviceRectangle((RectangleF)arcRecord.rclBox));
        float num = (rectangle.Left + rectangle.Right) / 2f;
        float num2 = (rectangle.Top + rectangle.Bottom) / 2f;
        PointF startPoint = this.ToDevicePoint((PointF)arcRecord.ptlStart);
        PointF endPoint = this.ToDevicePoint((PointF)arcRecord.ptlEnd);
        float num3 = this.ComputeAngle(num, num2, startPoint.X, startPoint.Y);
        float num4 = this.ComputeAngle(num, num2, endPoint.X, endPoint.Y);
        num4 -= num3;
        num4 = ((num4 < 0f) ? num4 : (num4 - 360f));
        if (this.GetDeviceContext().klb())
        {
            // Path mode appends the pie with the truncated box and the negative sweep, then
            // returns without drawing.
            this.GetDeviceContext().kkx().AddPie(rectangle, num3, num4);
            return;
        }
        // The implicit conversion gives the integer box as a RectangleF, which the hidden test and
        // the antg call use.
        RectangleF rectangleF = rectangle;
        bool flag = false;
        if (this.renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
        {
            flag = this.renderContext.__n846a445fc3a7e322428d606d().kal((double)rectangleF.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + rectangleF.Y), (double)rectangleF.Width, (double)rectangleF.Height);
        }
        if (!flag)
        {
            if (this.clipEnabled)
            {
                RectangleF rectangleF2 = rectangle;
                LayoutNode[] gradientPatternEtoIs = this.renderContext.__n74fadf1ec4fb19aafb73b504().ovz((double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + rectangleF2.Y), this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)rectangleF2.Height);
                this.ReleaseSegments(gradientPatternEtoIs);
            }
            if (this.renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
            {
                ViewportCell[] softMaskRectangle = this.renderContext.__n7b32447f1fc0fcc88c5ff95b().antg(this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)rectangleF.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + rectangleF.Y), (double)rectangleF.Width, (double)rectangleF.Height);
                this.ReleaseBlocks(softMaskRectangle);
            }
            // The fill call takes position, size and angles as separate floats, and the outline
            // call takes a RectangleF. Both receive the same truncated box.
            if (this.GetDeviceContext().kkv() != null)
            {
                this.GetSource().__nafe1a1088dec31100418974f(this.GetDeviceContext().kkv(), (float)rectangle.X, (float)rectangle.Y, (float)rectangle.Width, (float)rectangle.Height, num3, num4);
            }
            if (this.GetDeviceContext().kkw() != null)
            {
                this.GetSource().__n7533e28c7c5cd53355822e52(this.GetDeviceContext().kkw(), (RectangleF)rectangle, num3, num4);
            }
            if (this.clipEnabled)
            {
                this.ReleaseSegments(null);
            }
            this.ReleaseBlocks(null);
        }
    }

    /// <summary>
    /// Replays an arc record and, when isArcTo is set, also the line from the context's position to
    /// the arc start. Managed drawing only outlines, through kkw(). The native context then repeats
    /// the call with the record's logical values in every branch, so path mode, a missing kkw() or
    /// a hidden test never skip it.
    /// </summary>
    [SecuritySafeCritical]
    private void PlayArcTo(IntPtr recordPointer, bool isArcTo)
    {
        ArcRecord arcRecord = (ArcRecord)this.ReadStructure(recordPointer, typeof(ArcRecord));
        RectangleF arcBox = this.ToDeviceRectangle((RectangleF)arcRecord.rclBox);
        float num = ((float)arcBox.Left + (float)arcBox.Right) / 2f;
        float num2 = ((float)arcBox.Top + (float)arcBox.Bottom) / 2f;
        PointF startPoint = this.ToDevicePoint((PointF)arcRecord.ptlStart);
        PointF endPoint = this.ToDevicePoint((PointF)arcRecord.ptlEnd);
        float startAngle = this.ComputeAngle(num, num2, startPoint.X, startPoint.Y);
        float num3 = this.ComputeAngle(num, num2, endPoint.X, endPoint.Y);
        num3 -= startAngle;
        // Same negative-sweep rule as PlayArc2.
        num3 = ((num3 < 0f) ? num3 : (num3 - 360f));
        PointF pointF = PointF.Empty;
        PointF pointF2 = PointF.Empty;
        // pointF comes from kla() mapped to device space and starts the connecting line. pointF2
        // comes from GetArcCurrentPoint, applied to the logical box and start point and then
        // mapped, and ends the line.
        if (isArcTo)
        {
            pointF = this.ToDevicePoint(this.GetDeviceContext().kla());
            pointF2 = this.GetArcCurrentPoint((Rectangle)arcRecord.rclBox, (Point)arcRecord.ptlStart);
            pointF2 = this.ToDevicePoint(pointF2);
        }
        // In path mode the line and then the arc are appended to kkx(), and GraphicsPath links the
        // arc to the line's end.
        if (this.GetDeviceContext().klb())
        {
            if (isArcTo)
            {
                this.GetDeviceContext().kkx().AddLine(pointF, pointF2);
            }
            this.GetDeviceContext().kkx().AddArc(arcBox, startAngle, num3);
        }
        else if (this.GetDeviceContext().kkw() != null)
        {
            // Outside path mode, something is drawn only when kkw() exists. A record without it
            // only updates the native context below.
            RectangleF rectangleF = RectangleF.Empty;
            bool flag = false;
            if (isArcTo)
            {
                PointF[] array = new PointF[]
                {
                    pointF,
                    pointF2
                };
                // The loop builds the bounding box of the line's two points, with minimums
                // starting at float.MaxValue and maximums at 0. Points (10,40) and (30,20) give X
                // 10, Y 20, width 20 and height 20.
                float num4 = 3.40282347E+38f;
                float num5 = 0f;
                float num6 = 3.40282347E+38f;
                float num7 = 0f;
                foreach (PointF pointF3 in array)
                {
                    if (pointF3.Y < num6)
                    {
                        num6 = pointF3.Y;
                    }
                    if (pointF3.X < num4)
                    {
                        num4 = pointF3.X;
                    }
                    if (pointF3.Y > num7)
                    {
                        num7 = pointF3.Y;
                    }
                    if (pointF3.X > num5)
                    {
                        num5 = pointF3.X;
                    }
                }
                rectangleF = new RectangleF(num4, num6, num5 - num4, num7 - num6);
                flag = false;
                if (this.renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
                {
                    flag = this.renderContext.__n846a445fc3a7e322428d606d().kal((double)rectangleF.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + rectangleF.Y), (double)rectangleF.Width, (double)rectangleF.Height);
                }
                if (!flag)
                {
                    if (this.clipEnabled)
                    {
                        // The clip band is the line's vertical extent, from the smaller Y over the
                        // absolute Y difference; the example above gives 20 and 20.
                        float num8 = Math.Min(pointF.Y, pointF2.Y);
                        float num9 = Math.Abs(pointF.Y - pointF2.Y);
                        LayoutNode[] gradientPatternEtoIs = this.renderContext.__n74fadf1ec4fb19aafb73b504().ovz((double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + num8), this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)num9);
                        this.ReleaseSegments(gradientPatternEtoIs);
                    }
                    if (this.renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                    {
                        ViewportCell[] softMaskRectangle = this.renderContext.__n7b32447f1fc0fcc88c5ff95b().antg(this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)rectangleF.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + rectangleF.Y), (double)rectangleF.Width, (double)rectangleF.Height);
                        this.ReleaseBlocks(softMaskRectangle);
                    }
                    // The two-point array is outlined through __n7533e28c7c5cd53355822e52, the
                    // same method name PlayPie uses with a rectangle.
                    this.GetSource().__n7533e28c7c5cd53355822e52(this.GetDeviceContext().kkw(), array);
                    if (this.clipEnabled)
                    {
                        this.ReleaseSegments(null);
                    }
                    this.ReleaseBlocks(null);
                }
            }
            // The arc gets its own hidden test, clip band and block bracket over the whole device
            // box, independent of the line's result.
            rectangleF = arcBox;
            flag = false;
            if (this.renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
            {
                flag = this.renderContext.__n846a445fc3a7e322428d606d().kal((double)rectangleF.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + rectangleF.Y), (double)rectangleF.Width, (double)rectangleF.Height);
            }
            if (!flag)
            {
                if (this.clipEnabled)
                {
                    RectangleF rectangleF2 = arcBox;
                    LayoutNode[] gradientPatternEtoIs2 = this.renderContext.__n74fadf1ec4fb19aafb73b504().ovz((double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + rectangleF2.Y), this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)rectangleF2.Height);
                    this.ReleaseSegments(gradientPatternEtoIs2);
                }
                if (this.renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                {
                    ViewportCell[] softMaskRectangle2 = this.renderContext.__n7b32447f1fc0fcc88c5ff95b().antg(this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)rectangleF.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + rectangleF.Y), (double)rectangleF.Width, (double)rectangleF.Height);
                    this.ReleaseBlocks(softMaskRectangle2);
                }
                // The arc outline uses the untruncated device box, the start angle and the
                // negative sweep.
                this.GetSource().__nafe1a1088dec31100418974f(this.GetDeviceContext().kkw(), arcBox, startAngle, num3);
                if (this.clipEnabled)
                {
                    this.ReleaseSegments(null);
                }
                this.ReleaseBlocks(null);
            }
        }
        // The native calls take the record's logical coordinates, not the device values used for
        // managed drawing.
        Point ptlStart = (Point)arcRecord.ptlStart;
        Point ptlEnd = (Point)arcRecord.ptlEnd;
        if (isArcTo)
        {
            // GDI ArcTo draws the line and the arc and moves the context's current position to the
            // arc end. Plain Arc leaves the current position where it was.
            GdiNative.ArcTo(this.GetDeviceContext().kkp(), arcRecord.rclBox.left, arcRecord.rclBox.top, arcRecord.rclBox.right, arcRecord.rclBox.bottom, ptlStart.X, ptlStart.Y, ptlEnd.X, ptlEnd.Y);
            return;
        }
        GdiNative.Arc(this.GetDeviceContext().kkp(), arcRecord.rclBox.left, arcRecord.rclBox.top, arcRecord.rclBox.right, arcRecord.rclBox.bottom, ptlStart.X, ptlStart.Y, ptlEnd.X, ptlEnd.Y);
    }

    /// <summary>
    /// Acts only in path mode. It closes the current figure both in kkx() and in the native
    /// context's path, so both keep the same figures. Outside path mode the record has no effect.
    /// </summary>
    [SecuritySafeCritical]
    private void PlayCloseFigure(IntPtr recordPointer)
    {
        if (this.GetDeviceContext().klb())
        {
            this.GetDeviceContext().kkx().CloseFigure();
            GdiNative.CloseFigure(this.GetDeviceContext().kkp());
        }
    }

    /// <summary>
    /// Fills the collected path kkx() with kkv(), then fills the native context's path and passes
    /// null to kkr. The managed fill needs kkx(), kkv() and no path mode, but the native fill runs
    /// whenever the bounds check passes.
    /// </summary>
    [SecuritySafeCritical]
    private void PlayFillPath(IntPtr recordPointer)
    {
        PathRecord pathRecord = (PathRecord)this.ReadStructure(recordPointer, typeof(PathRecord));
        // A record whose bounds have negative width and height at origin 0,0 is ignored
        // completely, native call included, so neither path is consumed.
        if (pathRecord.rclBounds.Width < 0 && pathRecord.rclBounds.Height < 0 && pathRecord.rclBounds.TopLeft.X == 0 && pathRecord.rclBounds.TopLeft.Y == 0)
        {
            return;
        }
        if (this.GetDeviceContext().kkx() != null && !this.GetDeviceContext().klb() && this.GetDeviceContext().kkv() != null)
        {
            // Fill mode is copied from klh() onto kkx() before drawing, so the fill rule follows
            // the context.
            this.GetDeviceContext().kkx().FillMode = this.GetDeviceContext().klh();
            bool flag = this.renderContext == null || this.renderContext.__nd0d88046146360e71ae685ad();
            bool flag2 = false;
            if (this.clipEnabled)
            {
                // Unlike PlayRectangle, bounds one unit smaller than the surface in both
                // dimensions also count as a full-surface shape. For an 800 by 600 surface, 800 by
                // 600 and 799 by 599 both match, but 799 by 600 does not.
                if (this.renderContext.__n7d1a76e8d21e7eb822a2bbf9() != null && ((int)pathRecord.rclBounds.Width == this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxh.Width && (int)pathRecord.rclBounds.Height == this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxh.Height || (int)pathRecord.rclBounds.Width == this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxh.Width - 1 && (int)pathRecord.rclBounds.Height == this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxh.Height - 1))
                {
                    flag2 = true;
                }
            }
            else
            {
                LayeredGraphics layered = this.GetSource() as LayeredGraphics;
                if (layered != null && layered.GetPrimary().asxa() != null && (((int)pathRecord.rclBounds.Width == (int)layered.GetPrimary().asxa().GetSize().Width && (int)pathRecord.rclBounds.Height == (int)layered.GetPrimary().asxa().GetSize().Height) || ((int)pathRecord.rclBounds.Width == (int)layered.GetPrimary().asxa().GetSize().Width - 1 && (int)pathRecord.rclBounds.Height == (int)layered.GetPrimary().asxa().GetSize().Height - 1)))
                {
                    flag2 = true;
                }
            }
            if (flag || (!flag && !flag2))
            {
                // The bounds of the whole collected path under the current Graphics transform
                // drive the hidden test and both brackets.
                RectangleF bounds = this.GetDeviceContext().kkx().GetBounds(this.GetGraphics().Transform);
                bool flag3 = false;
                if (this.renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
                {
                    flag3 = this.renderContext.__n846a445fc3a7e322428d606d().kal((double)bounds.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y), (double)bounds.Width, (double)bounds.Height);
                }
                if (!flag3)
                {
                    if (this.clipEnabled)
                    {
                        RectangleF bounds2 = this.GetDeviceContext().kkx().GetBounds(this.GetGraphics().Transform);
                        LayoutNode[] gradientPatternEtoIs = this.renderContext.__n74fadf1ec4fb19aafb73b504().ovz((double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds2.Y), this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)bounds2.Height);
                        this.ReleaseSegments(gradientPatternEtoIs);
                    }
                    if (this.renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                    {
                        ViewportCell[] softMaskRectangle = this.renderContext.__n7b32447f1fc0fcc88c5ff95b().antg(this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)bounds.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y), (double)bounds.Width, (double)bounds.Height);
                        this.ReleaseBlocks(softMaskRectangle);
                    }
                    this.GetSource().__nafe1a1088dec31100418974f(this.GetDeviceContext().kkv(), this.GetDeviceContext().kkx());
                    if (this.clipEnabled)
                    {
                        this.ReleaseSegments(null);
                    }
                    this.ReleaseBlocks(null);
                }
            }
        }
        // GDI FillPath closes open figures, fills, and discards the native path. kkr(null) follows
        // whether or not the managed fill was drawn.
        GdiNative.FillPath(this.GetDeviceContext().kkp());
        this.GetDeviceContext().kkr(null);
    }

    /// <summary>
    /// Gated like PlayFillPath, except that only kkx() and no path mode are required. Fill with
    /// kkv() and outline with kkw() are each drawn when present, after one shared full-surface
    /// test, hidden test and bracket.
    /// </summary>
    [SecuritySafeCritical]
    private void PlayStrokeAndFillPath(IntPtr recordPointer)
    {
        PathRecord pathRecord = (PathRecord)this.ReadStructure(recordPointer, typeof(PathRecord));
        if (pathRecord.rclBounds.Width < 0 && pathRecord.rclBounds.Height < 0 && pathRecord.rclBounds.TopLeft.X == 0 && pathRecord.rclBounds.TopLeft.Y == 0)
        {
            return;
        }
        if (this.GetDeviceContext().kkx() != null && !this.GetDeviceContext().klb())
        {
            this.GetDeviceContext().kkx().FillMode = this.GetDeviceContext().klh();
            bool flag = this.renderContext == null || this.renderContext.__nd0d88046146360e71ae685ad();
            bool flag2 = false;
            if (this.clipEnabled)
            {
                if (this.renderContext.__n7d1a76e8d21e7eb822a2bbf9() != null && ((int)pathRecord.rclBounds.Width == this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxh.Width && (int)pathRecord.rclBounds.Height == this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxh.Height || (int)pathRecord.rclBounds.Width == this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxh.Width - 1 && (int)pathRecord.rclBounds.Height == this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxh.Height - 1))
                {
                    flag2 = true;
                }
            }
            else
            {
                LayeredGraphics layered = this.GetSource() as LayeredGraphics;
                if (layered != null && layered.GetPrimary().asxa() != null && (((int)pathRecord.rclBounds.Width == (int)layered.GetPrimary().asxa().GetSize().Width && (int)pathRecord.rclBounds.Height == (int)layered.GetPrimary().asxa().GetSize().Height) || ((int)pathRecord.rclBounds.Width == (int)layered.GetPrimary().asxa().GetSize().Width - 1 && (int)pathRecord.rclBounds.Height == (int)layered.GetPrimary().asxa().GetSize().Height - 1)))
                {
                    flag2 = true;
                }
            }
            if (flag || (!flag && !flag2))
            {
                RectangleF bounds = this.GetDeviceContext().kkx().GetBounds(this.GetGraphics().Transform);
                bool flag3 = false;
                if (this.renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
                {
                    flag3 = this.renderContext.__n846a445fc3a7e322428d606d().kal((double)bounds.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y), (double)bounds.Width, (double)bounds.Height);
                }
                if (!flag3)
                {
                    if (this.clipEnabled)
                    {
                        RectangleF bounds2 = this.GetDeviceContext().kkx().GetBounds(this.GetGraphics().Transform);
                        LayoutNode[] gradientPatternEtoIs = this.renderContext.__n74fadf1ec4fb19aafb73b504().ovz((double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds2.Y), this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)bounds2.Height);
                        this.ReleaseSegments(gradientPatternEtoIs);
                    }
                    if (this.renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                    {
                        ViewportCell[] softMaskRectangle = this.renderContext.__n7b32447f1fc0fcc88c5ff95b().antg(this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)bounds.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y), (double)bounds.Width, (double)bounds.Height);
                        this.ReleaseBlocks(softMaskRectangle);
                    }
                    if (this.GetDeviceContext().kkv() != null)
                    {
                        this.GetSource().__nafe1a1088dec31100418974f(this.GetDeviceContext().kkv(), this.GetDeviceContext().kkx());
                    }
                    if (this.GetDeviceContext().kkw() != null)
                    {
                        this.GetSource().__nafe1a1088dec31100418974f(this.GetDeviceContext().kkw(), this.GetDeviceContext().kkx());
                    }
                    if (this.clipEnabled)
                    {
                        this.ReleaseSegments(null);
                    }
                    this.ReleaseBlocks(null);
                }
            }
        }
        // GDI StrokeAndFillPath also consumes the native path, and kkr(null) follows in every case
        // that passed the bounds check.
        GdiNative.StrokeAndFillPath(this.GetDeviceContext().kkp());
        this.GetDeviceContext().kkr(null);
    }

    /// <summary>
    /// Outlines the collected path with kkw(). There is no full-surface test here, so only the
    /// hidden test can skip the stroke.
    /// </summary>
    [SecuritySafeCritical]
    private void PlayStrokePath(IntPtr recordPointer)
    {
        PathRecord pathRecord = (PathRecord)this.ReadStructure(recordPointer, typeof(PathRecord));
        if (pathRecord.rclBounds.Width < 0 && pathRecord.rclBounds.Height < 0 && pathRecord.rclBounds.TopLeft.X == 0 && pathRecord.rclBounds.TopLeft.Y == 0)
        {
            return;
        }
        if (this.GetDeviceContext().kkx() != null && !this.GetDeviceContext().klb() && this.GetDeviceContext().kkw() != null)
        {
            // Fill mode is copied from klh() in the same way as in the two fill handlers.
            this.GetDeviceContext().kkx().FillMode = this.GetDeviceContext().klh();
            RectangleF bounds = this.GetDeviceContext().kkx().GetBounds(this.GetGraphics().Transform);
            bool flag = false;
            if (this.renderContext.__n846a445fc3a7e322428d606d().kam() > 0)
            {
                flag = this.renderContext.__n846a445fc3a7e322428d606d().kal((double)bounds.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y), (double)bounds.Width, (double)bounds.Height);
            }
            if (!flag)
            {
                if (this.clipEnabled)
                {
                    RectangleF bounds2 = this.GetDeviceContext().kkx().GetBounds(this.GetGraphics().Transform);
                    LayoutNode[] gradientPatternEtoIs = this.renderContext.__n74fadf1ec4fb19aafb73b504().ovz((double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds2.Y), this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)bounds2.Height);
                    this.ReleaseSegments(gradientPatternEtoIs);
                }
                if (this.renderContext.__n7b32447f1fc0fcc88c5ff95b().anti() > 0)
                {
                    ViewportCell[] softMaskRectangle = this.renderContext.__n7b32447f1fc0fcc88c5ff95b().antg(this.renderContext.__n7d1a76e8d21e7eb822a2bbf9().jxi, (double)bounds.X, (double)((float)this.renderContext.__n6cb1bbe37574bdd0fefa0ae4() + bounds.Y), (double)bounds.Width, (double)bounds.Height);
                    this.ReleaseBlocks(softMaskRectangle);
                }
                this.GetSource().__nafe1a1088dec31100418974f(this.GetDeviceContext().kkw(), this.GetDeviceContext().kkx());
                if (this.clipEnabled)
                {
                    this.ReleaseSegments(null);
                }
                this.ReleaseBlocks(null);
            }
        }
        // GDI StrokePath strokes and discards the native path. kkr(null) then runs even when the
        // managed outline was skipped or kkw() is absent.
        GdiNative.StrokePath(this.GetDeviceContext().kkp());
        this.GetDeviceContext().kkr(null);
    }
}
