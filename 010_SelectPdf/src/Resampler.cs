/*
 * Resizes a bitmap by area averaging. Scale fixes the target size and the real per-axis ratios,
 * then asks Sample for each target pixel, which maps that pixel's footprint back onto the source
 * and sums every overlapped source pixel per channel, weighted by the share of the footprint it
 * covers.
 */
using System;

/// <summary>Scales a bitmap by averaging the source area covered by each target pixel.</summary>
internal sealed class Resampler : IScaler {
    private static double[] Sample(int x, int y, double scaleX, double scaleY, Bitmap source) {
        double startX = x / scaleX;
        double endX = (x + 1) / scaleX;
        int fromX = Math.Max(0, (int)Math.Round(Math.Floor(startX)));
        int toX = Math.Min(source.aeae(), (int)Math.Round(Math.Ceiling(endX)));
        double startY = y / scaleY;
        double endY = (y + 1) / scaleY;
        int fromY = Math.Max(0, (int)Math.Round(Math.Floor(startY)));
        int toY = Math.Min(source.aeab(), (int)Math.Round(Math.Ceiling(endY)));
        double[] result = new double[source.aead()];
        for (int sx = fromX; sx < toX; sx++) {
            for (int sy = fromY; sy < toY; sy++) {
                double[] pixel = source.aeab(sx, sy);
                // Overlap on each axis is the length of [sx, sx+1] inside the footprint, and
                // multiplying by scaleX * scaleY divides by the footprint area; at both ratios
                // 0.5, each of the four covered source pixels weighs 0.25.
                double coverage = MinOf(new double[] { 1d, sx + 1 - startX, endX - sx, endX - startX }) * MinOf(new double[] { 1d, sy + 1 - startY, endY - sy, endY - startY }) * (scaleX * scaleY);
                for (int channel = 0; channel < source.aead(); channel++) {
                    result[channel] += coverage * pixel[channel];
                }
            }
        }

        return result;
    }

    private static double MinOf(double[] values) {
        double min = values[0];
        for (int i = 1; i < values.Length; i++) {
            min = Math.Min(min, values[i]);
        }

        return min;
    }

    public Bitmap Scale(Bitmap source, double factor) {
        // Sizes truncate but never fall below 1, so the ratio can differ from factor: an extent of
        // 3 at factor 0.5 gives 1 and a ratio of 1/3.
        int width = Math.Max((int)(source.aeae() * factor), 1);
        int height = Math.Max((int)(source.aeab() * factor), 1);
        double scaleX = (double)width / source.aeae();
        double scaleY = (double)height / source.aeab();
        Bitmap result = new Bitmap(width, height, source.adzz(), source.aead());
        for (int y = 0; y < height; y++) {
            for (int x = 0; x < width; x++) {
                result.adzz(x, y, Sample(x, y, scaleX, scaleY, source));
            }
        }

        return result;
    }
}
