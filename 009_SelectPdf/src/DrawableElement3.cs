/*
 * Abstract base for drawable items that carry text, a DeviceColor, a location, a scale, a size and
 * a Quad of options. Subclasses supply CreateImage and the two Render overloads, one with an
 * explicit point and one without. The fields are plain get/set pairs, and the constructor gives
 * each instance its own Quad.
 */
using System.Drawing;
using System.Text;

internal abstract class DrawableElement3
{
    private string text;

    private DeviceColor appearance;

    private PointF location;

    private Quad options;

    private float scale;

    private SizeF size;

    public abstract void Render(DocumentCanvas canvas, PointF point);

    public abstract void Render(DocumentCanvas canvas);

    public abstract Image CreateImage();

    public SizeF Size()
    {
        return size;
    }

    public void SetSize(SizeF value)
    {
        size = value;
    }

    public string Text()
    {
        return text;
    }

    public void SetText(string value)
    {
        text = value;
    }

    public DeviceColor Appearance()
    {
        return appearance;
    }

    public void SetAppearance(DeviceColor value)
    {
        appearance = value;
    }

    internal Quad Options()
    {
        return options;
    }

    internal void SetOptions(Quad value)
    {
        options = value;
    }

    public float Scale()
    {
        return scale;
    }

    public void SetScale(float value)
    {
        scale = value;
    }

    public PointF Location()
    {
        return location;
    }

    public void SetLocation(PointF value)
    {
        location = value;
    }

    public DrawableElement3()
    {
        options = new Quad();
    }

    internal byte[] GetTextBytes()
    {
        // Encoding.Default varies by runtime (the ANSI code page on .NET Framework, UTF-8 on .NET
        // Core), and a null text makes GetBytes throw.
        return Encoding.Default.GetBytes(text);
    }
}
