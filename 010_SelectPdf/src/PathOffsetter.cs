/*
 * Offsets a set of paths by a signed distance and merges the result. AddPath stores each cleaned
 * path with its join and end style under polyNodes and remembers the closed-polygon vertex with
 * the greatest ikl. Execute then calls FixOrientations, builds raw offset outlines in DoOffset
 * through OffsetPoint and the join helpers, and unions them with PolygonClipper. The fields
 * srcPoly, destPoly, normals, sinA, delta and the arc rotation are working state for one DoOffset
 * pass, so one instance must not run two offsets at once.
 */
using System;
using System.Collections.Generic;

/// <summary>Grows or shrinks polygons and polylines by a given distance.</summary>
internal sealed class PathOffsetter {
    private List<List<Point>> destPolys;
    private List<Point> srcPoly;
    private List<Point> destPoly;
    private double delta;
    /// <summary>
    /// Cross product of the two edge normals meeting at the current vertex; set by OffsetPoint, or
    /// zeroed for end caps, and read by the join helpers.
    /// </summary>
    private double sinA;
    /// <summary>
    /// sin and cos rotate a unit vector by one arc step of 2π/steps; sin is negated for a negative
    /// delta so arcs turn the other way.
    /// </summary>
    private double sin;
    private double cos;
    /// <summary>
    /// Threshold on 1 + cos of the turn angle below which a miter becomes a bevel.
    /// </summary>
    private double miterLim;
    private double stepsPerRad;
    private double arcTolerance;
    private double scale;
    /// <summary>
    /// Holds a node index in ikk and a vertex index in ikl, not coordinates; an ikk of -1 means no
    /// closed polygon has been added.
    /// </summary>
    private Point lowest;
    private List<PointD> normals = new List<PointD>();
    private IListItem polyNodes = new IListItem();

    public PathOffsetter(double scale, double arcTolerance) {
        SetScale(scale);
        SetArcTolerance(arcTolerance);
        lowest.ikk = -1L;
    }

    public double GetArcTolerance() {
        return arcTolerance;
    }

    public void SetArcTolerance(double value) {
        arcTolerance = value;
    }

    public double GetScale() {
        return scale;
    }

    public void SetScale(double value) {
        scale = value;
    }

    public void Reset() {
        polyNodes.adki().Clear();
        lowest.ikk = -1L;
    }

    /// <summary>
    /// Rounds half away from zero, since the cast truncates toward zero: 2.5 gives 3 and -2.5 gives
    /// -3.
    /// </summary>
    internal static long RoundToLong(double value) {
        if (value < 0d) {
            return (long)(value - 0.5);
        }

        return (long)(value + 0.5);
    }

    public void AddPath(List<Point> path, LineJoinStyle joinType, PathEndStyle endType) {
        int highI = path.Count - 1;
        if (highI < 0) {
            return;
        }

        IListItem node = new IListItem();
        node.adjz = joinType;
        node.adka = endType;
        // Closed paths that repeat their first point at the end lose the repeats, so the closing
        // edge is not zero length.
        if (endType == PathEndStyle.CLOSED_LINE || endType == PathEndStyle.CLOSED_POLYGON) {
            while (highI > 0 && path[0] == path[highI]) {
                highI--;
            }
        }

        node.adjx.Capacity = highI + 1;
        node.adjx.Add(path[0]);
        int j = 0;
        int k = 0;
        // Consecutive duplicates are skipped; k tracks the kept vertex with the greatest ikl, ties
        // broken by the smaller ikk.
        for (int i = 1; i <= highI; i++) {
            if (node.adjx[j] != path[i]) {
                j++;
                node.adjx.Add(path[i]);
                if (path[i].ikl > node.adjx[k].ikl || path[i].ikl == node.adjx[k].ikl && path[i].ikk < node.adjx[k].ikk) {
                    k = j;
                }
            }
        }

        // j < 2 means fewer than three distinct vertices, which encloses no area; open paths and
        // closed lines are kept even with one point.
        if (endType == PathEndStyle.CLOSED_POLYGON && j < 2) {
            return;
        }

        polyNodes.adkd(node);
        if (endType != PathEndStyle.CLOSED_POLYGON) {
            return;
        }

        // The extreme vertex over all closed polygons lies on the outside of the whole set, so its
        // polygon's orientation later decides whether closed polygons are reversed.
        if (lowest.ikk < 0L) {
            lowest = new Point(polyNodes.adke() - 1, k);
            return;
        }

        Point ip = polyNodes.adki()[(int)lowest.ikk].adjx[(int)lowest.ikl];
        if (node.adjx[k].ikl > ip.ikl || node.adjx[k].ikl == ip.ikl && node.adjx[k].ikk < ip.ikk) {
            lowest = new Point(polyNodes.adke() - 1, k);
        }
    }

    public void AddPaths(List<List<Point>> paths, LineJoinStyle joinType, PathEndStyle endType) {
        foreach (List<Point> path in paths) {
            AddPath(path, joinType, endType);
        }
    }

    private void FixOrientations() {
        // If the polygon holding the extreme vertex fails mqf, every closed polygon is reversed,
        // making that outer one pass, and closed lines that pass are reversed; otherwise only
        // closed lines that fail are reversed.
        if (lowest.ikk >= 0L && !PolygonClipper.mqf(polyNodes.adki()[(int)lowest.ikk].adjx)) {
            for (int i = 0; i < polyNodes.adke(); i++) {
                IListItem node = polyNodes.adki()[i];
                if (node.adka == PathEndStyle.CLOSED_POLYGON || node.adka == PathEndStyle.CLOSED_LINE && PolygonClipper.mqf(node.adjx)) {
                    node.adjx.Reverse();
                }
            }

            return;
        }

        for (int i = 0; i < polyNodes.adke(); i++) {
            IListItem node = polyNodes.adki()[i];
            if (node.adka == PathEndStyle.CLOSED_LINE && !PolygonClipper.mqf(node.adjx)) {
                node.adjx.Reverse();
            }
        }
    }

    /// <summary>
    /// Right-hand unit normal (dy, -dx): from (0,0) to (10,0) gives (0,-1); coincident points give
    /// the zero vector.
    /// </summary>
    internal static PointD GetUnitNormal(Point pt1, Point pt2) {
        double dx = pt2.ikk - pt1.ikk;
        double dy = pt2.ikl - pt1.ikl;
        if (dx == 0d && dy == 0d) {
            return default(PointD);
        }

        double f = 1d / Math.Sqrt(dx * dx + dy * dy);
        dx *= f;
        dy *= f;
        return new PointD(dy, -dx);
    }

    private void DoOffset(double delta) {
        destPolys = new List<List<Point>>();
        this.delta = delta;
        // In this case closed polygons are copied as they are, and every open path or closed line
        // is dropped.
        if (PathUtil.igx(delta)) {
            destPolys.Capacity = polyNodes.adke();
            for (int i = 0; i < polyNodes.adke(); i++) {
                IListItem node = polyNodes.adki()[i];
                if (node.adka == PathEndStyle.CLOSED_POLYGON) {
                    destPolys.Add(node.adjx);
                }
            }

            return;
        }

        // A miter point lies delta * sqrt(2 / r) from its vertex, so r >= 2 / scale² keeps it
        // within scale * delta; scale 4 gives 0.125, and any scale up to 2 gives 0.5, which allows
        // at most 2 * delta.
        if (GetScale() > 2d) {
            miterLim = 2d / (GetScale() * GetScale());
        }
        else {
            miterLim = 0.5;
        }

        double tolerance;
        // Tolerance falls back to 0.25 and never exceeds a quarter of |delta|, which keeps the
        // acos argument at least 0.75 and steps above about 4.3.
        if (GetArcTolerance() <= 0d) {
            tolerance = 0.25;
        }
        else if (GetArcTolerance() > Math.Abs(delta) * 0.25) {
            tolerance = Math.Abs(delta) * 0.25;
        }
        else {
            tolerance = GetArcTolerance();
        }

        // Segments per full circle so that the chord sags by at most the tolerance: delta 10 with
        // tolerance 0.25 gives π / acos(0.975) ≈ 14.02.
        double steps = Math.PI / Math.Acos(1d - tolerance / Math.Abs(delta));
        sin = Math.Sin(2 * Math.PI / steps);
        cos = Math.Cos(2 * Math.PI / steps);
        stepsPerRad = steps / (2 * Math.PI);
        if (delta < 0d) {
            sin = -sin;
        }

        destPolys.Capacity = polyNodes.adke() * 2;
        for (int i = 0; i < polyNodes.adke(); i++) {
            IListItem node = polyNodes.adki()[i];
            srcPoly = node.adjx;
            int len = srcPoly.Count;
            // Empty paths are always skipped; when delta is not positive, only closed polygons of
            // three or more points remain, since lines have no inside to shrink into.
            if (len == 0 || delta <= 0d && (len < 3 || node.adka != PathEndStyle.CLOSED_POLYGON)) {
                continue;
            }

            destPoly = new List<Point>();
            // A single point becomes a circle of floor(steps) points for round joins, or otherwise
            // a square with corners at ±delta on both axes.
            if (len == 1) {
                if (node.adjz == LineJoinStyle.ROUND) {
                    double x = 1d;
                    double y = 0d;
                    for (int j = 1; j <= steps; j++) {
                        destPoly.Add(new Point(RoundToLong(srcPoly[0].ikk + x * delta), RoundToLong(srcPoly[0].ikl + y * delta)));
                        double x2 = x;
                        x = x * cos - sin * y;
                        y = x2 * sin + y * cos;
                    }
                }
                else {
                    // The walk visits (-1,-1), (1,-1), (1,1) and (-1,1), each scaled by delta.
                    double x = -1d;
                    double y = -1d;
                    for (int j = 0; j < 4; j++) {
                        destPoly.Add(new Point(RoundToLong(srcPoly[0].ikk + x * delta), RoundToLong(srcPoly[0].ikl + y * delta)));
                        if (x < 0d) {
                            x = 1d;
                        }
                        else if (y < 0d) {
                            y = 1d;
                        }
                        else {
                            x = -1d;
                        }
                    }
                }

                destPolys.Add(destPoly);
                continue;
            }

            normals.Clear();
            normals.Capacity = len;
            // normals[j] belongs to edge j→j+1; open paths repeat the last edge's normal so the
            // final vertex also has one.
            for (int j = 0; j < len - 1; j++) {
                normals.Add(GetUnitNormal(srcPoly[j], srcPoly[j + 1]));
            }

            if (node.adka == PathEndStyle.CLOSED_LINE || node.adka == PathEndStyle.CLOSED_POLYGON) {
                normals.Add(GetUnitNormal(srcPoly[len - 1], srcPoly[0]));
            }
            else {
                normals.Add(new PointD(normals[len - 2]));
            }

            if (node.adka == PathEndStyle.CLOSED_POLYGON) {
                // k starts at the last vertex so that vertex 0 joins the wrapping edge to edge 0.
                int k = len - 1;
                for (int j = 0; j < len; j++) {
                    OffsetPoint(j, ref k, node.adjz);
                }

                destPolys.Add(destPoly);
            }
            else if (node.adka == PathEndStyle.CLOSED_LINE) {
                int k = len - 1;
                for (int j = 0; j < len; j++) {
                    OffsetPoint(j, ref k, node.adjz);
                }

                destPolys.Add(destPoly);
                // The second pass walks backwards with every normal negated and shifted by one, so
                // the closed line yields a separate outline on each side.
                destPoly = new List<Point>();
                PointD last = normals[len - 1];
                for (int j = len - 1; j > 0; j--) {
                    normals[j] = new PointD(-normals[j - 1].X, -normals[j - 1].Y);
                }

                normals[0] = new PointD(-last.X, -last.Y);
                k = 0;
                for (int j = len - 1; j >= 0; j--) {
                    OffsetPoint(j, ref k, node.adjz);
                }

                destPolys.Add(destPoly);
            }
            else {
                // First side: interior vertices only, because the two ends are handled as caps.
                int k = 0;
                for (int j = 1; j < len - 1; j++) {
                    OffsetPoint(j, ref k, node.adjz);
                }

                Point pt;
                // A butt end adds just the two points a perpendicular delta either side of the
                // last vertex.
                if (node.adka == PathEndStyle.OPEN_BUTT) {
                    int j = len - 1;
                    pt = new Point(RoundToLong(srcPoly[j].ikk + normals[j].X * delta), RoundToLong(srcPoly[j].ikl + normals[j].Y * delta));
                    destPoly.Add(pt);
                    pt = new Point(RoundToLong(srcPoly[j].ikk - normals[j].X * delta), RoundToLong(srcPoly[j].ikl - normals[j].Y * delta));
                    destPoly.Add(pt);
                }
                else {
                    int j = len - 1;
                    k = len - 2;
                    // With sinA at 0 and the last normal negated, the helpers see a turn of π: a
                    // round cap sweeps a half circle, and a square cap gets tan(π/4) = 1, pushing
                    // both corners delta past the end.
                    sinA = 0d;
                    normals[j] = new PointD(-normals[j].X, -normals[j].Y);
                    if (node.adka == PathEndStyle.OPEN_SQUARE) {
                        AddBevelJoin(j, k, true);
                    }
                    else {
                        AddRoundJoin(j, k);
                    }
                }

                // Negating and shifting the normals turns them for the return walk along the other
                // side, from len-2 back to 1.
                for (int j = len - 1; j > 0; j--) {
                    normals[j] = new PointD(-normals[j - 1].X, -normals[j - 1].Y);
                }

                normals[0] = new PointD(-normals[1].X, -normals[1].Y);
                k = len - 1;
                for (int j = k - 1; j > 0; j--) {
                    OffsetPoint(j, ref k, node.adjz);
                }

                if (node.adka == PathEndStyle.OPEN_BUTT) {
                    pt = new Point(RoundToLong(srcPoly[0].ikk - normals[0].X * delta), RoundToLong(srcPoly[0].ikl - normals[0].Y * delta));
                    destPoly.Add(pt);
                    pt = new Point(RoundToLong(srcPoly[0].ikk + normals[0].X * delta), RoundToLong(srcPoly[0].ikl + normals[0].Y * delta));
                    destPoly.Add(pt);
                }
                else {
                    // The start cap mirrors the end cap, since normals[0] is now the negation of
                    // normals[1].
                    k = 1;
                    sinA = 0d;
                    if (node.adka == PathEndStyle.OPEN_SQUARE) {
                        AddBevelJoin(0, 1, true);
                    }
                    else {
                        AddRoundJoin(0, 1);
                    }
                }

                destPolys.Add(destPoly);
            }
        }
    }

    public void Execute(ref List<List<Point>> solution, double delta) {
        solution.Clear();
        FixOrientations();
        DoOffset(delta);
        PolygonClipper clipper = new PolygonClipper();
        clipper.igx(destPolys, PolyRole.SUBJECT, true);
        // Growing: a union of the raw outlines under the positive fill rule removes the loops left
        // at concave vertices.
        if (delta > 0d) {
            clipper.mqf(ClipOp.UNION, solution, FillRule.POSITIVE, FillRule.POSITIVE);
            return;
        }

        // Shrinking: a rectangle 10 units outside the outlines' bounds is added, clipper.mqf(true)
        // is set, and the union is taken under the negative fill rule; the first result is taken
        // to be that rectangle and removed.
        Rect bounds = PathUtil.igx(destPolys);
        List<Point> outer = new List<Point>(4);
        outer.Add(new Point(bounds.tpl - 10L, bounds.tpo + 10L));
        outer.Add(new Point(bounds.tpn + 10L, bounds.tpo + 10L));
        outer.Add(new Point(bounds.tpn + 10L, bounds.tpm - 10L));
        outer.Add(new Point(bounds.tpl - 10L, bounds.tpm - 10L));
        clipper.igx(outer, PolyRole.SUBJECT, true);
        clipper.mqf(true);
        clipper.mqf(ClipOp.UNION, solution, FillRule.NEGATIVE, FillRule.NEGATIVE);
        if (solution.Count > 0) {
            solution.RemoveAt(0);
        }
    }

    public void Execute(ref SelectionList solution, double delta) {
        solution.ClearAll();
        FixOrientations();
        DoOffset(delta);
        PolygonClipper clipper = new PolygonClipper(1);
        clipper.igx(destPolys, PolyRole.SUBJECT, true);
        if (delta > 0d) {
            clipper.mqf(ClipOp.UNION, solution, FillRule.POSITIVE, FillRule.POSITIVE);
            return;
        }

        Rect bounds = PathUtil.igx(destPolys);
        List<Point> outer = new List<Point>(4);
        outer.Add(new Point(bounds.tpl - 10L, bounds.tpo + 10L));
        outer.Add(new Point(bounds.tpn + 10L, bounds.tpo + 10L));
        outer.Add(new Point(bounds.tpn + 10L, bounds.tpm - 10L));
        outer.Add(new Point(bounds.tpl - 10L, bounds.tpm - 10L));
        clipper.igx(outer, PolyRole.SUBJECT, true);
        clipper.mqf(true);
        clipper.mqf(ClipOp.UNION, solution, FillRule.NEGATIVE, FillRule.NEGATIVE);
        // The tree form expects the rectangle as the single top node. Its children are lifted to
        // the top, the first by replacing it in place with adjw set to solution; any other result
        // empties the solution.
        if (solution.adke() == 1 && solution.adki()[0].adke() > 0) {
            IListItem outerNode = solution.adki()[0];
            solution.adki().Capacity = outerNode.adke();
            solution.adki()[0] = outerNode.adki()[0];
            solution.adki()[0].adjw = solution;
            for (int i = 1; i < outerNode.adke(); i++) {
                solution.adkd(outerNode.adki()[i]);
            }

            return;
        }

        solution.ClearAll();
    }

    /// <summary>
    /// Adds the offset geometry for vertex j, where k is the previous edge still in effect.
    /// </summary>
    private void OffsetPoint(int j, ref int k, LineJoinStyle joinType) {
        sinA = normals[k].X * normals[j].Y - normals[j].X * normals[k].Y;
        // A turn that moves the offset point by less than one unit is dropped when the edges point
        // the same way: one point on edge k is added and the method returns before k = j, so the
        // next vertex is still measured against edge k.
        if (Math.Abs(sinA * delta) < 1d) {
            if (normals[k].X * normals[j].X + normals[j].Y * normals[k].Y > 0d) {
                destPoly.Add(new Point(RoundToLong(srcPoly[j].ikk + normals[k].X * delta), RoundToLong(srcPoly[j].ikl + normals[k].Y * delta)));
                return;
            }
        }
        else if (sinA > 1d) {
            sinA = 1d;
        }
        else if (sinA < -1d) {
            sinA = -1d;
        }

        // A turn against the offset side is concave: both edge offsets are joined through the
        // original vertex, and the overlap this creates is removed by the union in Execute.
        if (sinA * delta < 0d) {
            destPoly.Add(new Point(RoundToLong(srcPoly[j].ikk + normals[k].X * delta), RoundToLong(srcPoly[j].ikl + normals[k].Y * delta)));
            destPoly.Add(srcPoly[j]);
            destPoly.Add(new Point(RoundToLong(srcPoly[j].ikk + normals[j].X * delta), RoundToLong(srcPoly[j].ikl + normals[j].Y * delta)));
        }
        else {
            switch (joinType) {
                case LineJoinStyle.MITER:
                    // r is 1 + cos of the turn: 2 for straight, 1 for a right angle, and near 0
                    // for a hairpin.
                    double r = 1d + (normals[j].X * normals[k].X + normals[j].Y * normals[k].Y);
                    if (r >= miterLim) {
                        AddMiterJoin(j, k, r);
                    }
                    else {
                        AddBevelJoin(j, k, false);
                    }

                    break;
                case LineJoinStyle.BEVEL:
                    AddBevelJoin(j, k, false);
                    break;
                case LineJoinStyle.ROUND:
                    AddRoundJoin(j, k);
                    break;
            }
        }

        k = j;
    }

    internal void AddBevelJoin(int j, int k, bool square) {
        // dx = tan(angle / 4); for a square cap, each point is pushed along its own edge by delta
        // * dx.
        double dx = Math.Tan(Math.Atan2(sinA, normals[k].X * normals[j].X + normals[k].Y * normals[j].Y) / 4d);
        destPoly.Add(new Point(RoundToLong(srcPoly[j].ikk + delta * (normals[k].X - (square ? normals[k].Y * dx : 0d))), RoundToLong(srcPoly[j].ikl + delta * (normals[k].Y + (square ? normals[k].X * dx : 0d)))));
        destPoly.Add(new Point(RoundToLong(srcPoly[j].ikk + delta * (normals[j].X + (square ? normals[j].Y * dx : 0d))), RoundToLong(srcPoly[j].ikl + delta * (normals[j].Y - (square ? normals[j].X * dx : 0d)))));
    }

    internal void AddMiterJoin(int j, int k, double r) {
        // For a right angle, normals (0,-1) and (1,0) give r = 1 and the point vertex + (delta,
        // -delta), the corner of the offset square.
        double q = delta / r;
        destPoly.Add(new Point(RoundToLong(srcPoly[j].ikk + (normals[k].X + normals[j].X) * q), RoundToLong(srcPoly[j].ikl + (normals[k].Y + normals[j].Y) * q)));
    }

    internal void AddRoundJoin(int j, int k) {
        double a = Math.Atan2(sinA, normals[k].X * normals[j].X + normals[k].Y * normals[j].Y);
        // Example: with steps ≈ 14.02, stepsPerRad ≈ 2.23, so a quarter turn gives round(3.5) = 4
        // rotated points plus the exact end point on edge j.
        int steps = Math.Max((int)RoundToLong(stepsPerRad * Math.Abs(a)), 1);
        double x = normals[k].X;
        double y = normals[k].Y;
        for (int i = 0; i < steps; i++) {
            destPoly.Add(new Point(RoundToLong(srcPoly[j].ikk + x * delta), RoundToLong(srcPoly[j].ikl + y * delta)));
            double x2 = x;
            x = x * cos - sin * y;
            y = x2 * sin + y * cos;
        }

        destPoly.Add(new Point(RoundToLong(srcPoly[j].ikk + normals[j].X * delta), RoundToLong(srcPoly[j].ikl + normals[j].Y * delta)));
    }
}
