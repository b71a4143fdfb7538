/// <summary>
/// Strokes dashed straight lines and curves on a Canvas. Each method derives a dash length from the
/// line width and the straight endpoint distance through MeasureLength. It brackets the stroke
/// settings in SaveState and RestoreState so color, width, cap and dash do not outlast the call.
/// </summary>
internal sealed class SegmentDrawer : DrawableBase {
    public override int GetHandleCount()
{
return 4;}
    /// <summary>
    /// The dash is measured on the unadjusted length, and only then does AdjustEndpoints replace
    /// the four coordinates. Example: LineWidth 2 gives a dash unit of 5, and endpoints (0,0) to
    /// (30,40) give a length of 50.
    /// </summary>
    public override void DrawFull(Canvas canvas, float x1, float y1, float x2, float y2, DrawableBase.ArrowDirection direction, float startOffset, float endOffset){float dashUnit=LineWidth*2.5f;float dx=x2-x1;float dy=y2-y1;double length=System.Math.Sqrt(dx*dx+dy*dy);
float dash=
base.MeasureLength(length,dashUnit);float[]points=AdjustEndpoints(x1,y1,x2,y2,direction);x1=points[0];y1=points[1];x2=points[2];y2=points[3];canvas.SaveState().SetStrokeColor(GraphicsState.GetColor()).SetLineWidth(LineWidth).SetLineCap(1);GraphicsState.ApplyTo(canvas);canvas.SetDashPattern(0f,dash,dash/2f).MoveTo(x1,y1).LineTo(x2,y2).Stroke().RestoreState();}
    /// <summary>
    /// A line counts as horizontal when its y values differ by less than 0.0005. Such a line ends
    /// one line width early, so at width 2 a line from x 10 to 100 stops at 98.
    /// </summary>
    public override void DrawWithLabel(Canvas canvas, float x1, float y1, float x2, float y2, DrawableBase.ArrowDirection direction){float dash;bool horizontal;float dashUnit=LineWidth*2.5f;float dx=x2-x1;float dy=y2-y1;double length=System.Math.Sqrt(dx*dx+dy*dy);
dash=
base.MeasureLength(length,dashUnit);horizontal=false;if(System.Math.Abs(y2-y1)<0.0005f){horizontal=true;}if(horizontal){x2-=LineWidth;}canvas.SaveState();canvas.SetStrokeColor(GraphicsState.GetColor());GraphicsState.ApplyTo(canvas);canvas.SetLineWidth(LineWidth);canvas.SetLineCap(1);canvas.SetDashPattern(0f,dash,dash/2f).MoveTo(x1,y1).LineTo(x2,y2).Stroke();canvas.RestoreState();}
    /// <summary>
    /// The dash uses the straight chord between the endpoints, not the curve length. The bounds
    /// hold the start point and the signed width and height to the end.
    /// </summary>
    public override void DrawSegment(Canvas canvas, float x1, float y1, float x2, float y2, float control1X, float control1Y, float control2X, float control2Y, DrawableBase.ArrowDirection direction, float startSize, float endSize){float dashUnit=LineWidth*2.5f;float dx=x2-x1;float dy=y2-y1;double length=System.Math.Sqrt(dx*dx+dy*dy);
float dash=
base.MeasureLength(length,dashUnit);canvas.SaveState().SetStrokeColor(GraphicsState.GetColor());GraphicsState.ApplyTo(canvas);canvas.SetLineWidth(LineWidth).SetLineCap(1).SetDashPattern(0f,dash,dash/2f);
ElementContext bounds=new ElementContext(x1,y1,x2-x1,y2-y1);float[]xs=new float[]{control1X,control2X};float[]ys=new float[]{control1Y,control2Y};DrawCurve(canvas,bounds,xs,ys,direction,startSize,endSize);}
    [System.Obsolete("logic moved to super-class")]
    protected internal override float MeasureLength(double length, float unit){return
base.MeasureLength(length,unit);}
}
