/*
 * Holds visibility, caption, opacity and a 12-value matrix for an element, and exposes them as a
 * PropertyBag3 through ISource.Provide. The setters only store values. The values reach the bag
 * when a changing handler, registered at construction, calls WriteAttributes. A fixed name entry
 * is placed in the bag right after that handler is attached.
 */
using System;
using System.Text;

internal sealed class ElementOptions2 : ISource
{
    private bool visible;
    private string caption;
    private float opacity;
    private float[] matrix;
    private PropertyBag3 attributes = new PropertyBag3();
    public ElementOptions2()
    {
        InitializeAttributes();
    }
    public bool GetVisible()
    {
        return visible;
    }
    public void SetVisible(bool value)
    {
        visible = value;
    }
    public string GetCaption()
    {
        return caption;
    }
    public void SetCaption(string value)
    {
        caption = value;
    }
    public float GetOpacity()
    {
        return opacity;
    }
    public void SetOpacity(float value)
    {
        opacity = value;
    }
    public float[] GetMatrix()
    {
        return matrix;
    }
    public void SetMatrix(float[] value)
    {
        if (value != null) {
            // Arrays with fewer than 12 values are refused with ArgumentOutOfRangeException. Null
            // is allowed and means no matrix.
            if (value.Length < 12) {
                throw new ArgumentOutOfRangeException(StringResolver.Decode(-75574707), StringResolver.Decode(-75574703));
            }
        }
        matrix = value;
    }
    internal PropertyBag3 GetAttributes()
    {
        return attributes;
    }
    protected void InitializeAttributes()
    {
        // Runs WriteAttributes whenever the bag reports a change, so the bag's entries are
        // refilled from the current fields.
        attributes.AddChangingHandler(new FrameHandler(OnAttributesChanging));
        attributes.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75574780)));
    }
    private void OnAttributesChanging(object sender, ContextEventArgs2 e)
    {
        WriteAttributes();
    }
    protected void WriteAttributes()
    {
        // Opacity is stored on a 0–100 scale and written as a fraction: for example, 50 becomes
        // 0.5.
        GetAttributes().SetEntry(StringResolver.Decode(-75685646), new NumericValue(opacity / 100f));
        GetAttributes().SetEntry(StringResolver.Decode(-75685825), new AnnotationItem(visible));
        // A null or empty caption leaves any earlier caption entry in place rather than clearing
        // it.
        if (caption != null && caption.Length > 0) {
            GetAttributes().SetEntry(StringResolver.Decode(-75685673), new PdfName(caption));
        }
        // Only the first 12 values are formatted into one string, even if the array is longer.
        if (matrix != null && matrix.Length >= 12) {
            StringBuilder builder = new StringBuilder();
            builder.AppendFormat(StringResolver.Decode(-75574767), new object[] {
             matrix[0],
             matrix[1],
             matrix[2],
             matrix[3],
             matrix[4],
             matrix[5],
             matrix[6],
             matrix[7],
             matrix[8],
             matrix[9],
             matrix[10],
             matrix[11]});
            GetAttributes().SetEntry(StringResolver.Decode(-75685696), new PdfName(builder.ToString()));
        }
    }
    PdfObject2 ISource.Provide()
    {
        return attributes;
    }
}
