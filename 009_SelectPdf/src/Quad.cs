/// <summary>
/// Holds four float values with individual accessors. GetPrimary returns x, and SetAll writes one
/// value to all four. IsUniform compares the values exactly, so 0.1 and 0.1000001 count as
/// different, and a NaN in any value makes it false.
/// </summary>
internal sealed class Quad
{
    float x;
    float y;
    float z;
    float w;

    public float GetX()
    {
        return x;
    }

    public void SetX(float value)
    {
        x = value;
    }

    public float GetY()
    {
        return y;
    }

    public void SetY(float value)
    {
        y = value;
    }

    public float GetZ()
    {
        return z;
    }

    public void SetZ(float value)
    {
        z = value;
    }

    public float GetW()
    {
        return w;
    }

    public void SetW(float value)
    {
        w = value;
    }

    public float GetPrimary()
    {
        return x;
    }

    public void SetAll(float value)
    {
        z = value;
        y = value;
        x = value;
        w = value;
    }

    /// <summary>
    /// checks if all four values are the same
    /// </summary>
    public bool IsUniform()
    {
        return z == y && z == x && z == w;
    }
}
