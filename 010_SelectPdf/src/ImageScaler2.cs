using System;

internal sealed class ImageScaler2
{
    #region Constants

    private static readonly Dimension FullSize = Dimension.pti(100f);

    #endregion

    #region Calculations

    public static float[] ComputeSize(BackgroundLayer layer, float availableWidth, float availableHeight)
    {
        DeferredState state;

        if (layer.GetPosition() != null || !layer.GetInsets().IsTerminated())
        {
            state = layer.GetInsets();
        }
        else
        {
            state = ComputeFitState(layer, availableWidth, availableHeight);
        }

        Dimension width = state.GetPrimary();
        Dimension height = state.GetSecondary();

        Nullable<float>[] size = new Nullable<float>[2];

        if (width != null && width.ptk() >= 0f)
        {
            bool keepWidthRatio = layer.GetPosition() == null && height == null;
            ApplyWidth(width, availableWidth, keepWidthRatio, layer, size);
        }

        if (height != null && height.ptk() >= 0f)
        {
            bool keepHeightRatio = layer.GetPosition() == null && width == null;
            ApplyHeight(height, availableHeight, keepHeightRatio, layer, size);
        }

        FillDefaults(size, availableWidth, availableHeight, layer, layer.GetPosition() != null);

        return new float[] {
            (float) size[0], (float) size[1]
        };
    }

    private static DeferredState ComputeFitState(BackgroundLayer layer, float availableWidth, float availableHeight)
    {
        double widthRatio = availableWidth / layer.GetWidth();
        double heightRatio = availableHeight / layer.GetHeight();

        if (layer.GetInsets().WasFinalized())
        {
            return CreateState(widthRatio > heightRatio);
        }
        else if (layer.GetInsets().WasAborted())
        {
            return CreateState(widthRatio < heightRatio);
        }
        else
        {
            return new DeferredState();
        }
    }

    private static DeferredState CreateState(bool byWidth)
    {
        DeferredState state = new DeferredState();

        if (byWidth)
        {
            state.SetHandles(FullSize, null);
        }
        else
        {
            state.SetHandles(null, FullSize);
        }

        return state;
    }

    private static void ApplyWidth(Dimension width, float availableWidth, bool keepRatio, BackgroundLayer layer, Nullable<float>[] size)
    {
        if (keepRatio)
        {
            if (width.ptm())
            {
                ScaleFromWidth(availableWidth * width.ptk() / 100f, layer, size);
            }
            else
            {
                ScaleFromWidth(width.ptk(), layer, size);
            }
        }
        else
        {
            if (width.ptm())
            {
                size[0] = availableWidth * width.ptk() / 100f;
            }
            else
            {
                size[0] = width.ptk();
            }
        }
    }

    private static void ApplyHeight(Dimension height, float availableHeight, bool keepRatio, BackgroundLayer layer, Nullable<float>[] size)
    {
        if (keepRatio)
        {
            if (height.ptm())
            {
                ScaleFromHeight(availableHeight * height.ptk() / 100f, layer, size);
            }
            else
            {
                ScaleFromHeight(height.ptk(), layer, size);
            }
        }
        else
        {
            if (height.ptm())
            {
                size[1] = availableHeight * height.ptk() / 100f;
            }
            else
            {
                size[1] = height.ptk();
            }
        }
    }

    private static void ScaleFromWidth(float width, BackgroundLayer layer, Nullable<float>[] size)
    {
        float scale = (layer.GetWidth() == 0f) ? 1f : (width / layer.GetWidth());

        size[0] = width;
        size[1] = layer.GetHeight() * scale;
    }

    private static void ScaleFromHeight(float height, BackgroundLayer layer, Nullable<float>[] size)
    {
        float scale = (layer.GetHeight() == 0f) ? 1f : (height / layer.GetHeight());

        size[0] = layer.GetWidth() * scale;
        size[1] = height;
    }

    private static void FillDefaults(Nullable<float>[] size, float availableWidth, float availableHeight, BackgroundLayer layer, bool useAvailable)
    {
        if (useAvailable)
        {
            size[0] = (size[0].HasValue) ? size[0] : availableWidth;
            size[1] = (size[1].HasValue) ? size[1] : availableHeight;
        }
        else
        {
            size[0] = (size[0].HasValue) ? size[0] : layer.GetWidth();
            size[1] = (size[1].HasValue) ? size[1] : layer.GetHeight();
        }
    }

    #endregion
}
