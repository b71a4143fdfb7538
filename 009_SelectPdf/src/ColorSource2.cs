/// <summary>
/// Three-component colour value exposed as a PDF array of numbers in red, green, blue order. Each
/// setter updates its field, and updates the matching array element in place, only when the value
/// differs. The array returned by Provide therefore stays in step without being rebuilt.
/// </summary>
public sealed class ColorSource2 : ISource
{
    private float red;

    private float green;

    private float blue = 1f;

    private ObjectArray2 components = new ObjectArray2();

    public ColorSource2()
    {
        // Initialize takes its third component first, so this call yields the array [0, 0, 1].
        Initialize( blue, red, green );
    }

    public ColorSource2( float value )
    {
        // Builds [0, 0, value]. SetBlue then brings the field, which starts at 1, to the same
        // value, and rewrites index 2 only if value differs from 1.
        Initialize( value, red, green );
        SetBlue( value );
    }

    public ColorSource2( float first, float second, float third )
    {
        red = first;
        green = second;
        blue = third;
        Initialize( third, first, second );
    }

    public float Red()
    {
        return red;
    }

    public void SetRed( float value )
    {
        if ( red != value )
        {
            red = value;
            UpdateComponent( 0, value );
        }
    }

    public float Green()
    {
        return green;
    }

    public void SetGreen( float value )
    {
        if ( green != value )
        {
            green = value;
            UpdateComponent( 1, value );
        }
    }

    public float Blue()
    {
        return blue;
    }

    public void SetBlue( float value )
    {
        if ( blue != value )
        {
            blue = value;
            UpdateComponent( 2, value );
        }
    }

    private void Initialize( float third, float first, float second )
    {
        PdfObject2[] values = new PdfObject2[3];
        values[0] = new NumericValue( first );
        values[1] = new NumericValue( second );
        values[2] = new NumericValue( third );
        components.AddRange( values );
    }

    private void UpdateComponent( int index, float value )
    {
        NumericValue component = components[index] as NumericValue;
        component.SetValue( value );
    }

    PdfObject2 ISource.Provide()
    {
        return components;
    }
}
