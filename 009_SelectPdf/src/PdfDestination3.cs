/*
 * PDF destination array built from a page, a fit kind, a location and a zoom. The setters only
 * store values. The array items are produced in WriteTo, which calls SetDefaultFit to add the page
 * reference, the kind's name and whatever numbers that kind needs, then lets the base array write
 * itself. Location coordinates pass through the page renderer's ConvertCoordinates and are then
 * truncated to integers.
 */
using System;
using System.Drawing;

internal sealed class PdfDestination3 : PdfArray, ActionTarget
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private DestinationKind _destinationType;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private float _zoom;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PointF _location;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfPage2 _page;

    public PdfDestination3(PdfPage2 dst)
    {
        if (dst == null)
            throw new Exception(StringResolver.Decode(-75901179));

        _page = dst;
        // A negative coordinate counts as unset: DefaultFitXYZ writes a SessionState item in place
        // of that number.
        _location = new Point(-1, -1);
        // XYZ is the starting kind; zoom stays 0 until set and is written as is.
        _destinationType = DestinationKind.XYZ;
    }

    public float GetZoom()
    {
        return _zoom;
    }

    public void SetZoom(float value)
    {
        if (_zoom != value)
        {
            _zoom = value;
        }
    }

    public PdfPage2 GetPage()
    {
        return _page;
    }

    public void SetPage(PdfPage2 value)
    {
        if (_page != value)
        {
            _page = value;
        }
    }

    public DestinationKind GetDestinationType()
    {
        return _destinationType;
    }

    public void SetDestinationType(DestinationKind value)
    {
        if (_destinationType != value)
        {
            _destinationType = value;
        }
    }

    public PointF GetLocation()
    {
        return _location;
    }

    public void SetLocation(PointF value)
    {
        if (_location != value)
        {
            _location = value;
        }
    }

    protected internal WrappedSource CreateReference()
    {
        // If the page is not a DocumentPage, the reference is built from null.
        return new WrappedSource(GetPage() as DocumentPage);
    }

    protected internal ObjectUri CreateName()
    {
        // The enum member's name, such as XYZ or FitH, becomes the written name.
        return new ObjectUri(GetDestinationType().ToString());
    }

    public override void WriteTo(CompressingWriter writer)
    {
        if (writer == null)
            throw new Exception(StringResolver.Decode(-75901133));

        // Items are rebuilt at each write, so the values set before this call are the ones that
        // reach the output.
        Clear();
        SetDefaultFit();
        base.WriteTo(writer);
    }

    protected internal FixedValue CreateNumber(int p)
    {
        return new FixedValue(p);
    }

    private void SetDefaultFit()
    {
        switch (GetDestinationType())
        {
            // Kinds not listed below add nothing to the array.
            default:
                break;

            case DestinationKind.XYZ:
                DefaultFitXYZ();
                break;

            case DestinationKind.Fit:
                DefaultFit();
                break;

            case DestinationKind.FitH:
                DefaultFitH();
                break;

            case DestinationKind.FitV:
                DefaultFitV();
                break;

            case DestinationKind.FitBH:
                DefaultFitBH();
                break;

            case DestinationKind.FitBV:
                DefaultFitBV();
                break;

            case DestinationKind.FitB:
                DefaultFitB();
                break;
        }
    }

    private void DefaultFitXYZ()
    {
        // The renderer is cast to DocumentLayout; any other renderer yields null, and the
        // coordinate conversions below would then throw.
        DocumentLayout pageSize = GetPage().GetRenderer() as DocumentLayout;

        base.AddItem(CreateReference());
        base.AddItem(CreateName());

        // Example: location (-1, 50) writes the reference, the name, a SessionState item for left,
        // the converted 50 truncated for top, and then the zoom.
        if (_location.X >= 0)
        {
            var _temp1 = GetLocation();
            // Only X is taken from the converted point; the 0 passed for Y is discarded.
            _temp1 = pageSize.ConvertCoordinates(_temp1.X, 0.0f);
            int left = (int)_temp1.X;
            base.AddItem(CreateNumber(left));
        }
        else
        {
            base.AddItem(new SessionState());
        }

        if (_location.Y >= 0)
        {
            var _temp1 = pageSize.ConvertCoordinates(0.0f, GetLocation().Y);
            int top = (int)_temp1.Y;
            base.AddItem(CreateNumber(top));
        }
        else
        {
            base.AddItem(new SessionState());
        }

        // Zoom is written as a floating operand, unlike the integer coordinates.
        base.AddItem(new DoubleOperand(_zoom));
    }

    private void DefaultFit()
    {
        base.AddItem(CreateReference());
        base.AddItem(CreateName());
    }

    private void DefaultFitH()
    {
        PointF temp;
        DocumentLayout pageSize = GetPage().GetRenderer() as DocumentLayout;

        base.AddItem(CreateReference());
        base.AddItem(CreateName());
        // Unlike XYZ, there is no check for a negative Y here, so the starting -1 is converted and
        // written; FitV treats X the same way.
        temp = pageSize.ConvertCoordinates(0.0f, GetLocation().Y);
        int top = (int)temp.Y;
        base.AddItem(CreateNumber(top));
    }

    private void DefaultFitV()
    {
        PointF temp;
        DocumentLayout pageSize = GetPage().GetRenderer() as DocumentLayout;

        base.AddItem(CreateReference());
        base.AddItem(CreateName());
        temp = pageSize.ConvertCoordinates(GetLocation().X, 0.0f);
        int left = (int)temp.X;
        base.AddItem(CreateNumber(left));
    }

    private void DefaultFitBH()
    {
        // The bounding-box kinds reuse FitH, FitV and Fit, writing the same numbers under their
        // own name.
        DefaultFitH();
    }

    private void DefaultFitBV()
    {
        DefaultFitV();
    }

    private void DefaultFitB()
    {
        DefaultFit();
    }
}
