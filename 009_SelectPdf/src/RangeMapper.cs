/// <summary>
/// Base for function objects built from a PDF dictionary that map input numbers to output numbers,
/// with clamping on both sides. The constructor captures two optional number arrays from the
/// dictionary as the input and output ranges. Create and CreateFrom read the dictionary's type
/// number and build the matching subclass. Callers use Apply, which clamps the inputs to the input
/// range, passes them to the subclass's Evaluate, and clamps the results to the output range when
/// one is present.
/// </summary>
internal abstract class RangeMapper
{
    private ObjectArray2 inputRange = null;

    private ObjectArray2 outputRange = null;

    private PropertyBag3 dictionary = null;

    protected abstract double[] Evaluate(double[] values);

    public RangeMapper(PropertyBag3 source)
    {
        dictionary = source;
        // A missing key and an entry that is not an ObjectArray2 both leave the range null.
        inputRange = source.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75502077))) ? source.GetEntries()[new PdfName(StringResolver.Decode(-75502077))] as ObjectArray2 : null;
        outputRange = source.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75501205))) ? source.GetEntries()[new PdfName(StringResolver.Decode(-75501205))] as ObjectArray2 : null;
    }

    internal ObjectArray2 GetInputRange()
    {
        return inputRange;
    }

    internal void SetInputRange( ObjectArray2 value )
    {
        inputRange = value;
    }

    internal ObjectArray2 GetOutputRange()
    {
        return outputRange;
    }

    internal void SetOutputRange( ObjectArray2 value )
    {
        outputRange = value;
    }

    internal static RangeMapper Create( PdfObject2 source )
    {
        PropertyBag3 found = ResolveDictionary( source );
        if ( found != null )
        {
            if ( found.GetEntries().ContainsKey( new PdfName(StringResolver.Decode(-75501956)) ) )
            {
                // Types 0, 2, 3 and 4 build subclasses; type 1, any other number, or a missing
                // type entry returns null.
                switch ( ( found.GetEntries()[new PdfName(StringResolver.Decode(-75501956))] as NumericValue ).IntValue() )
                {
                    default:
                        break;
                    case 1:
                        break;
                    case 0:
                        return new ModelTable( found );
                    case 2:
                        return new PowerCurveFunction( found );
                    case 3:
                        return new PiecewiseCurve( found );
                    case 4:
                        return new PostScriptCalculatorFunction( found );
                }
            }
        }
        return null;
    }

    internal static RangeMapper CreateFrom( PropertyBag3 source )
    {
        if ( source.GetEntries().ContainsKey( new PdfName(StringResolver.Decode(-75501956)) ) )
        {
            switch ( ( source.GetEntries()[new PdfName(StringResolver.Decode(-75501956))] as NumericValue ).IntValue() )
            {
                default:
                    break;
                case 1:
                    break;
                case 0:
                    return new ModelTable( source );
                case 2:
                    return new PowerCurveFunction( source );
                case 3:
                    return new PiecewiseCurve( source );
                case 4:
                    return new PostScriptCalculatorFunction( source );
            }
        }
        return null;
    }

    private static PropertyBag3 ResolveDictionary( PdfObject2 source )
    {
        ObjectArray2 array = source as ObjectArray2;
        if ( array != null )
        {
            // For an array source, only element 3 is examined, as a dictionary or as a reference
            // to one. If it is neither, the array falls through and the method returns null.
            PropertyBag3 found = array[3] as PropertyBag3;
            if ( found != null )
            {
                return found;
            }
            ValueReference nested = array[3] as ValueReference;
            if ( nested != null )
            {
                return nested.GetValue() as PropertyBag3;
            }
        }
        ValueReference reference = source as ValueReference;
        if ( reference != null )
        {
            return reference.GetValue() as PropertyBag3;
        }
        return source as PropertyBag3;
    }

    internal double[] Apply( double[] values )
    {
        return ClampToOutput( Evaluate( ClampToInput( values ) ) );
    }

    /// <summary>
    /// The input range must be present and hold at least two numbers per input, with the min at 2i
    /// and the max at 2i+1. For example, with range [0 1 0 10] the inputs [1.5, -2] become [1, 0].
    /// </summary>
    private double[] ClampToInput( double[] values )
    {
        double[] result = new double[values.Length];
        {
            int index = 0;
            while ( index < values.Length )
            {
                double min = ( this.GetInputRange()[2 * index] as NumericValue ).FloatValue();
                double max = ( this.GetInputRange()[2 * index + 1] as NumericValue ).FloatValue();
                result[index] = Clamp( values[index], min, max );
                index++;
            }
        }
        return result;
    }

    private double[] ClampToOutput( double[] values )
    {
        // Without an output range, Evaluate's results are returned unchanged.
        if ( this.GetOutputRange() == null )
        {
            return values;
        }
        double[] result = new double[values.Length];
        {
            int index = 0;
            while ( index < values.Length )
            {
                double min = ( this.GetOutputRange()[2 * index] as NumericValue ).FloatValue();
                double max = ( this.GetOutputRange()[2 * index + 1] as NumericValue ).FloatValue();
                result[index] = Clamp( values[index], min, max );
                index++;
            }
        }
        return result;
    }

    internal static double Interpolate( double x, double xMin, double xMax, double yMin, double yMax )
    {
        // Linear map from [xMin, xMax] onto [yMin, yMax]: x = 5 in [0, 10] mapped onto [100, 200]
        // gives 100 + 5 * 10 = 150. Equal xMin and xMax divide by zero, which gives infinity or
        // NaN rather than an exception.
        return yMin + ( x - xMin ) * ( ( yMax - yMin ) / ( xMax - xMin ) );
    }

    internal static double Clamp( double value, double min, double max )
    {
        // Min is tested first, so when min is above max a low value returns min. A NaN value fails
        // both tests and is returned as is.
        if ( value < min )
        {
            return min;
        }
        if ( value > max )
        {
            return max;
        }
        return value;
    }
}
