/*
 * Turns vector outlines into System.Drawing GraphicsPath objects and caches them so each outline
 * is built only once. There are two kinds of outline: shape collections and font glyphs. Shapes
 * are keyed by the ShapeCollection3 instance itself, and glyphs use a two-level lookup, first on
 * glyph index and then on code. On a miss, the public GetPath overloads build the path with the
 * identity transform and store it. They then return a clone, so callers can transform or dispose
 * their copy without changing the cached one. Building and lookup run under one lock object, and
 * because C# locks are reentrant, GetPath can call BuildPath while it already holds that lock.
 */
using System.Collections.Generic;
using System.Drawing;
using drawing = System.Drawing.Drawing2D;

internal sealed class PathCache
{
    /// <summary>
    /// The outer key is the glyph's GetIndex value and the inner key is its GetCode value; an inner
    /// dictionary is created the first time an index is seen.
    /// </summary>
    Dictionary<int, Dictionary<ushort, drawing::GraphicsPath>> glyphPaths = new Dictionary<int, Dictionary<ushort, drawing::GraphicsPath>>();

    /// <summary>
    /// Lookups go through ShapeCollection3's own equality and hash code, so two collections that do
    /// not compare equal each get their own entry.
    /// </summary>
    Dictionary<ShapeCollection3, drawing::GraphicsPath> shapePaths = new Dictionary<ShapeCollection3, drawing::GraphicsPath>();

    private readonly object syncRoot = new object();

    /// <summary>
    /// Copies the six affine coefficients into the GDI+ matrix in the same order, with M31 and M32
    /// as the translation, and narrows each double to float.
    /// </summary>
    public static drawing::Matrix ToMatrix(AffineTransform matrix)
        => new drawing::Matrix((float)matrix.M11(), (float)matrix.M12(), (float)matrix.M21(), (float)matrix.M22(), (float)matrix.M31(), (float)matrix.M32());

    /// <summary>
    /// Uses the outline from parameters.Source(), so this overload shares the shape cache.
    /// </summary>
    public drawing::GraphicsPath GetPath(SynthParameters parameters)
        => GetPath(parameters.Source());

    public drawing::GraphicsPath GetPath(ShapeCollection3 shapes)
    {
        lock (syncRoot)
        {
            // On a miss the path is built untransformed; any transform is applied by the caller to
            // the returned clone.
            if (!shapePaths.TryGetValue(shapes, out drawing::GraphicsPath result))
            {
                result = BuildPath(shapes, AffineTransform.Identity());

                shapePaths[shapes] = result;
            }

            return (drawing::GraphicsPath)result.Clone();
        }
    }

    public drawing::GraphicsPath BuildPath(ShapeCollection3 shapes, AffineTransform matrix)
    {
        lock (syncRoot)
        {
            using drawing::Matrix target = ToMatrix(matrix);

            drawing::GraphicsPath graphicsPath = new drawing::GraphicsPath();

            // Each RenderState becomes one figure, which begins at the point from GetStyle; each
            // segment then starts where the previous one ended.
            foreach (RenderState item in shapes.Shapes())
            {
                graphicsPath.StartFigure();

                PointD start = item.GetStyle();
                PointF current = new(((float)start.GetX()), ((float)start.GetY()));

                foreach (ExpressionNode element in item.GetItems())
                {
                    if (element is LineSegment line)
                    {
                        // Both endpoints are transformed, but current keeps the untransformed end,
                        // so the next segment transforms its start again from source coordinates.
                        PointF[] currentPoints = { current, new(((float)line.GetState().GetX()), ((float)line.GetState().GetY())) };

                        target.TransformPoints(currentPoints);

                        graphicsPath.AddLine(currentPoints[0], currentPoints[1]);

                        current = new(((float)line.GetState().GetX()), ((float)line.GetState().GetY()));
                    }
                    else if (element is BorderStyles curve)
                    {
                        // This is a cubic segment: current is the start, Primary and Secondary are
                        // the control points and Tertiary is the end point.
                        PointF[] points = { current, new(((float)curve.Primary().GetX()), ((float)curve.Primary().GetY())), new(((float)curve.Secondary().GetX()), ((float)curve.Secondary().GetY())), new(((float)curve.Tertiary().GetX()), ((float)curve.Tertiary().GetY())) };

                        target.TransformPoints(points);

                        graphicsPath.AddBezier(points[0], points[1], points[2], points[3]);

                        current = new(((float)curve.Tertiary().GetX()), ((float)curve.Tertiary().GetY()));
                    }
                }

                // GetIsEnabled decides whether the figure is closed back to its start point;
                // otherwise the figure stays open.
                if (item.GetIsEnabled())
                {
                    graphicsPath.CloseFigure();
                }
            }

            return graphicsPath;
        }
    }

    public drawing::GraphicsPath GetPath(TextElement4 glyph)
    {
        lock (syncRoot)
        {
            if (!glyphPaths.TryGetValue(glyph.GetIndex(), out var value))
            {
                value = new Dictionary<ushort, drawing::GraphicsPath>();

                glyphPaths[glyph.GetIndex()] = value;
            }

            drawing::GraphicsPath path = null;

            // For example, glyphs with index 3 and codes 65 and 66 share one inner dictionary and
            // get two separate cached paths.
            if (!value.TryGetValue(glyph.GetCode(), out path))
            {
                path = BuildPath(glyph, AffineTransform.Identity());

                value[glyph.GetCode()] = path;
            }

            return (drawing::GraphicsPath)path.Clone();
        }
    }

    private drawing::GraphicsPath BuildPath(TextElement4 glyph, AffineTransform matrix)
    {
        lock (syncRoot)
        {
            using drawing::Matrix target = ToMatrix(matrix);
            drawing::GraphicsPath graphicsPath = new drawing::GraphicsPath();

            // A glyph with no outline gets an empty path, and GetPath still caches it, so later
            // lookups do not rebuild it.
            if (glyph.GetStyle() == null)
            {
                return graphicsPath;
            }

            foreach (var item in glyph.GetStyle())
            {
                graphicsPath.StartFigure();

                PointD start = item.GetStyle();
                PointF current = new(((float)start.GetX()), ((float)start.GetY()));

                foreach (ExpressionNode element in item.GetItems())
                {
                    if (element is LineSegment line)
                    {
                        PointF[] currentPoints = { current, new(((float)line.GetState().GetX()), ((float)line.GetState().GetY())) };

                        target.TransformPoints(currentPoints);

                        graphicsPath.AddLine(currentPoints[0], currentPoints[1]);

                        current = new(((float)line.GetState().GetX()), ((float)line.GetState().GetY()));
                    }
                    else if (element is BorderStyles curve)
                    {
                        PointF[] points = { current, new(((float)curve.Primary().GetX()), ((float)curve.Primary().GetY())), new(((float)curve.Secondary().GetX()), ((float)curve.Secondary().GetY())), new(((float)curve.Tertiary().GetX()), ((float)curve.Tertiary().GetY())) };

                        target.TransformPoints(points);

                        graphicsPath.AddBezier(points[0], points[1], points[2], points[3]);

                        current = new(((float)curve.Tertiary().GetX()), ((float)curve.Tertiary().GetY()));
                    }
                    else if (element is LinkPair quad)
                    {
                        // A quadratic segment is added as a cubic whose control points lie two
                        // thirds of the way from its start and from its end point to the quad's
                        // control point.
                        PointF[] points = { current, new(((float)quad.GetControlPoint().GetX()), ((float)quad.GetControlPoint().GetY())), new(((float)quad.GetEndPoint().GetX()), ((float)quad.GetEndPoint().GetY())) };

                        target.TransformPoints(points);

                        graphicsPath.AddBezier(points[0], OpenTypeFontReader.TwoThirdsToward(points[0], points[1]), OpenTypeFontReader.TwoThirdsToward(points[2], points[1]), points[2]);

                        current = new(((float)quad.GetEndPoint().GetX()), ((float)quad.GetEndPoint().GetY()));
                    }
                }

                if (item.GetIsEnabled())
                {
                    graphicsPath.CloseFigure();
                }
            }

            return graphicsPath;
        }
    }

    /// <summary>
    /// Disposes and drops every cached path; clones that were already handed out remain separate
    /// objects and are not affected.
    /// </summary>
    public void Clear()
    {
        lock (syncRoot)
        {
            foreach (var inner in glyphPaths.Values)
            {
                foreach (var path in inner.Values)
                {
                    path.Dispose();
                }
            }

            glyphPaths.Clear();

            foreach (var path in shapePaths.Values)
            {
                path.Dispose();
            }

            shapePaths.Clear();
        }
    }
}
