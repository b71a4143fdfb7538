/*
 * Builds and holds dash patterns for drawn lines as a float array of dash and gap lengths plus a
 * scale value. GetDashArray turns a DashStyle and size into lengths. The Create methods wrap such
 * an array in a pattern with scale 0, unless CreateScaled is given a scale. ScaleDashes multiplies
 * an existing array, ToString writes the lengths and scale through the serializers, and Clone
 * gives the copy its own array.
 */
using System;
using System.Diagnostics;
using System.Drawing.Drawing2D;
using System.IO;

#nullable enable

internal sealed class DashPattern : ICloneable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float[]? dashes;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float scale;

    public DashPattern(float[]? dashes, float scale)
    {
        if (dashes == null)
        {
            throw new Exception(ResourceStrings.msu(-1997754039));
        }
        this.Dashes(dashes);
        this.Scale(scale);
    }
    public static DashPattern CreateSolid()
    {
        // The size 1 only scales the dash lengths, which are empty for Solid; the pattern's scale
        // is still 0 because CreateFromDashes passes 0.
        return CreateFromStyle(DashStyle.Solid, 1f);
    }
    public float Scale()
    {
        return this.scale;
    }
    public void Scale(float value)
    {
        if (this.scale != value)
        {
            this.scale = value;
        }
    }
    public float[]? Dashes()
    {
        return this.dashes;
    }
    public void Dashes(float[]? value)
    {
        if (this.dashes != value)
        {
            this.dashes = value;
        }
    }
    /// <summary>
    /// Each style has fixed base lengths multiplied by size; Dash with size 2 gives {6, 6}, and Dot
    /// with size 2 gives {2, 4.6}. Solid and any unknown style give an empty array, so the result
    /// is never null.
    /// </summary>
    public static float[]? GetDashArray(DashStyle style, float size)
    {
        float[]? result = null;

        switch (style)
        {
            case DashStyle.Dash:
                {
                    result = new float[]
                    {
                        3f * size,
                        3f * size
                    };
                }
                break;

            case DashStyle.DashDot:
                {
                    result = new float[]
                    {
                        3f * size,
                        1.3f * size,
                        1.0f * size,
                        1.3f * size
                    };
                }
                break;

            case DashStyle.DashDotDot:
                {
                    result = new float[]
                    {
                        3f * size,
                        1.3f * size,
                        1.0f * size,
                        1.3f * size,
                        1.0f * size,
                        1.3f * size
                    };
                }
                break;

            case DashStyle.Dot:
                {
                    result = new float[]
                    {
                        1.0f * size,
                        2.3f * size
                    };
                }
                break;

            case DashStyle.Solid:
            default:
                {
                    result = new float[]
                    {
                    };
                }
                break;
        }

        return result;
    }
    public static DashPattern CreateFromStyle(DashStyle style, float size)
    {
        return CreateFromDashes(GetDashArray(style, size));
    }
    public static DashPattern CreateFromDashes(float[]? floats)
    {
        return CreateScaled(floats, 0f);
    }
    public static DashPattern CreateScaled(float[]? floats, float pixelSize)
    {
        if (floats == null)
        {
            throw new Exception(ResourceStrings.msu(-1997754039));
        }
        return new DashPattern(floats, pixelSize);
    }

    /// <summary>
    /// A new array is returned and the input is left unchanged; for example {3, 1.3} with factor 2
    /// gives {6, 2.6}.
    /// </summary>
    public static float[]? ScaleDashes(float[]? values, float factor)
    {
        if (values == null)
        {
            throw new Exception(ResourceStrings.msu(-1997754039));
        }

        float[] result = new float[values.Length];
        for (int i = 0; i < values.Length; i++)
        {
            result[i] = values[i] * factor;
        }

        return result;
    }
    public override string ToString()
    {
        string results = string.Empty;

        using (var memoryStream = new MemoryStream())
        {
            using (var writer = new StateValue(memoryStream))
            {
                // The lengths, a separator string from resources and the scale are written in that
                // order, then flushed so the stream holds all bytes before they are decoded with
                // the writer's encoding.
                ArraySerializer.mlq(this.dashes!).ApplyState(writer);
                writer.dzf(ResourceStrings.msu(-1997677711));
                new DoubleSerializer(this.scale).ApplyState(writer);
                writer.Flush();
                results = new string(writer.Encoding.GetChars(memoryStream.ToArray()));
            }
        }
        return results;
    }

    public object Clone()
    {
        // MemberwiseClone would share the dashes array, so the array is copied to keep the clone's
        // lengths independent of this pattern.
        DashPattern clone = (DashPattern)this.MemberwiseClone();

        float[] values = new float[this.dashes!.Length];
        this.dashes.CopyTo(values, 0);
        clone.dashes = values;

        return clone;
    }
}
