/*
 * Holds emulated screen settings (size, mobile and touch flags, orientation and scale factor) as a
 * mutable value with value-based equality. Equals, the operators and GetHashCode all read the same
 * six fields plus EqualityContract, so two instances with identical settings compare equal and
 * hash alike. Clone goes through the protected copy constructor to make a field-for-field
 * duplicate, and ToString writes every field through AppendFields.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;

internal sealed class DeviceMetrics : IEquatable<DeviceMetrics>
{
    private int width;

    private int height;

    private bool isMobile;

    /// <summary>
    /// Starts at 1.0 so an instance from the parameterless constructor renders unscaled; every
    /// other field starts at zero or false.
    /// </summary>
    private double deviceScaleFactor = 1.0;

    private bool isLandscape;

    private bool hasTouch;

    /// <summary>
    /// Copies all six fields; a field added to the class must be copied here too, or Clone will
    /// drop it.
    /// </summary>
    protected DeviceMetrics(DeviceMetrics original)
    {
        width = original.width;
        height = original.height;
        isMobile = original.isMobile;
        deviceScaleFactor = original.deviceScaleFactor;
        isLandscape = original.isLandscape;
        hasTouch = original.hasTouch;
    }

    public DeviceMetrics()
    {
    }

    /// <summary>
    /// Compared in Equals and mixed into the hash, so only instances reporting the same contract
    /// type can be equal.
    /// </summary>
    protected Type EqualityContract => typeof(DeviceMetrics);

    /// <summary>
    /// Returns a fresh 800 by 600 instance on every read, so a caller can change it without
    /// affecting later reads.
    /// </summary>
    public static DeviceMetrics Default => new DeviceMetrics
    {
        Width = 800,
        Height = 600
    };

    public int Width
    {
        get
        {
            return width;
        }
        set
        {
            width = value;
        }
    }

    public int Height
    {
        get
        {
            return height;
        }
        set
        {
            height = value;
        }
    }

    public bool IsMobile
    {
        get
        {
            return isMobile;
        }
        set
        {
            isMobile = value;
        }
    }

    public double DeviceScaleFactor
    {
        get
        {
            return deviceScaleFactor;
        }
        set
        {
            deviceScaleFactor = value;
        }
    }

    public bool IsLandscape
    {
        get
        {
            return isLandscape;
        }
        set
        {
            isLandscape = value;
        }
    }

    public bool HasTouch
    {
        get
        {
            return hasTouch;
        }
        set
        {
            hasTouch = value;
        }
    }

    public override string ToString()
    {
        StringBuilder stringBuilder = new StringBuilder(StringResolver.Decode(-75651582));
        stringBuilder.Append(StringResolver.Decode(-75670723));
        // AppendFields always returns true, so a space always precedes the closing brace.
        if (AppendFields(stringBuilder))
        {
            stringBuilder.Append(' ');
        }
        stringBuilder.Append('}');
        return stringBuilder.ToString();
    }

    protected bool AppendFields(StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException when little stack remains, instead of letting
        // the stack overflow.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(StringResolver.Decode(-75640895));
        builder.Append(Width);
        builder.Append(StringResolver.Decode(-75640880));
        builder.Append(Height);
        builder.Append(StringResolver.Decode(-75651564));
        builder.Append(IsMobile);
        builder.Append(StringResolver.Decode(-75651528));
        builder.Append(DeviceScaleFactor);
        builder.Append(StringResolver.Decode(-75651131));
        builder.Append(IsLandscape);
        builder.Append(StringResolver.Decode(-75651092));
        builder.Append(HasTouch);
        return true;
    }

    public static bool operator !=(DeviceMetrics left, DeviceMetrics right)
    {
        return !(left == right);
    }

    public static bool operator ==(DeviceMetrics left, DeviceMetrics right)
    {
        // Covers two nulls as well as one instance; after this, a null left operand with a
        // non-null right returns false.
        if ((object)left == right)
        {
            return true;
        }
        if ((object)left == null)
        {
            return false;
        }
        return left.Equals(right);
    }

    public override int GetHashCode()
    {
        // Each step multiplies the running hash by -1521134295 before adding the next field's
        // hash, so field order matters and swapped width and height values usually hash
        // differently.
        return (((((EqualityComparer<Type>.Default.GetHashCode(EqualityContract) * -1521134295 + EqualityComparer<int>.Default.GetHashCode(width)) * -1521134295 + 
            EqualityComparer<int>.Default.GetHashCode(height)) * -1521134295 + EqualityComparer<bool>.Default.GetHashCode(isMobile)) * -1521134295 + 
            EqualityComparer<double>.Default.GetHashCode(deviceScaleFactor)) * -1521134295 + EqualityComparer<bool>.Default.GetHashCode(isLandscape)) * -1521134295 + 
            EqualityComparer<bool>.Default.GetHashCode(hasTouch);
    }

    public override bool Equals(object obj)
    {
        return Equals(obj as DeviceMetrics);
    }

    public bool Equals(DeviceMetrics other)
    {
        if ((object)this == other)
        {
            return true;
        }
        if ((object)other == null)
        {
            return false;
        }
        // The double comparison goes through double.Equals, so two NaN scale factors count as
        // equal.
        if (EqualityContract == other.EqualityContract && EqualityComparer<int>.Default.Equals(width, other.width) && EqualityComparer<int>.Default.Equals(height, other.height) && EqualityComparer<bool>.Default.Equals(isMobile, other.isMobile) && EqualityComparer<double>.Default.Equals(deviceScaleFactor, other.deviceScaleFactor) && EqualityComparer<bool>.Default.Equals(isLandscape, other.isLandscape))
        {
            return EqualityComparer<bool>.Default.Equals(hasTouch, other.hasTouch);
        }
        return false;
    }

    /// <summary>
    /// The duplicate shares no state with this instance, so changing one leaves the other
    /// untouched.
    /// </summary>
    public DeviceMetrics Clone()
    {
        return new DeviceMetrics(this);
    }
}
