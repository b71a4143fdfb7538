/// <summary>
/// Holds a block of float samples placed at (x, y). The constructor stores width as both stride and
/// bytesPerPixel and height as arga, then allocates width × height floats, so 3 × 2 gives 6. The
/// copy constructor copies arga rows of stride samples each, reading source rows at
/// other.bytesPerPixel spacing and writing them packed. GetKind reports 4, and both
/// GetValue/SetValue and GetSamples/SetSamples share one array.
/// </summary>
internal sealed class FloatGrid : PixelFormat2
{
    float[] data;

    public FloatGrid(int x, int y, int width, int height)
    {
        this.arfx = x;
        this.arfy = y;
        this.stride = width;
        this.arga = height;
        this.argb = 0;
        this.bytesPerPixel = width;
        this.data = new float[width * height];
    }

    public FloatGrid(FloatGrid other)
    {
        this.arfx = other.arfx;
        this.arfy = other.arfy;
        this.stride = other.stride;
        this.arga = other.arga;
        this.argb = 0;
        this.bytesPerPixel = this.stride;
        this.data = new float[this.stride * this.arga];
        for (var row = 0; row < this.arga; row++)
        {
            System.Array.Copy(other.data, row * other.bytesPerPixel, this.data, row * this.bytesPerPixel, this.stride);
        }
    }

    public override int GetKind() => 4;

    public override object GetValue() => data;

    public override void SetValue(object o) => data = (float[])o;

    public float[] GetSamples() => data;

    public void SetSamples(float[] points) => data = points;

    public override string ToString()
    {
        var str = base.ToString();
        if (this.data != null)
        {
            str = str + StringResolver.Decode(-75526971) + this.data.Length.ToString() + StringResolver.Decode(-75526954);
        }

        return str;
    }
}
