/// <summary>
/// Rescales the coded integer samples of one block back to their value range, either in place in an
/// int block or into a packed float block copied from a cropped int buffer. Each CreateReversed
/// call reads per-component settings from the three parameter sets kept by the constructor. It then
/// takes the signed path, a pure shift, or the scaled path, a weight times powers of two, and
/// returns the block. The intBuffer field is reused between calls as the copy target.
/// </summary>
internal sealed class Dequantizer : ReshapedLayer
{
    private const int IntType = 3;
    private const int FloatType = 4;

    private KeyMatcher matcher;
    private ScaleModel scaleModel;
    private GridConstraintSolver solver;
    private IntMatrix intBuffer;
    private int dataType;

    internal Dequantizer(ISurface source, int[] ranges, ParameterSet2 parameters)
        : base(source, ranges, parameters)
    {
        // The number of ranges must equal the dimension count reported by the source, or
        // construction throws ArgumentException.
        if (ranges.Length != ((IVector)source).__n82be57e7f06feaade5be16b1())
        {
            throw new System.ArgumentException("dimsLength != lut.getDimensionsLength()");
        }

        scaleModel = parameters.Offset;
        matcher = parameters.aasp;
        solver = parameters.Mode;
    }

    public override int Scale(int component) { return 0; }

    public override PixelFormat2 CreateNode(int component, int column, int row, QuadNode node, PixelFormat2 block)
    { return this.CreateReversed(component, column, row, node, block); }

    public override PixelFormat2 CreateReversed(int component, int column, int row, QuadNode node, PixelFormat2 block)
    {
        bool isSigned = matcher.MatchesSecondaryKey(CachedValue, component);
        bool isResidual = matcher.MatchesPrimaryKey(CachedValue, component);
        LookupTables2 ln = (LookupTables2)scaleModel.GetCellValue(CachedValue, component);
        int a2ScaledRTo = (int)solver.GetCellValue(CachedValue, component);

        // Kind 3 selects the int path and kind 4 the float path; any other kind leaves both sample
        // arrays null.
        dataType = block.GetKind();
        if (isSigned)
        {
            if (dataType != IntType)
            {
                throw new System.ArgumentException("Signed data must result in float, short or int data buffers");
            }
        }

        var iData = (int[])null;
        var fData = (float[])null;
        var fDataCropped = (int[])null;

        switch(dataType)
        {
            case IntType:
                block = agfa.Blit(component, column, row, node, block);
                iData = (int[])block.GetValue();
                break;

            case FloatType:
                // Float output is made by copying samples into the reused intBuffer and then
                // writing them, converted, into a float array.
                intBuffer = (IntMatrix)agfa.Copy(component, column, row, node, intBuffer);
                fDataCropped = intBuffer.Data();

                if (block == null) {
                    block = new FloatGrid();
                }

                block.arfx = intBuffer.arfx;
                block.arfy = intBuffer.arfy;
                block.stride = intBuffer.stride;
                block.arga = intBuffer.arga;

                block.argb = 0;
                block.bytesPerPixel = block.stride;
                block.argd = intBuffer.argd;

                fData = (float[])block.GetValue();

                // The block's float array is reused when it is large enough, and reallocated only
                // when it is absent or shorter than width times height.
                if (fData == null || fData.Length < block.stride * block.arga) {
                    fData = new float[block.stride * block.arga];
                    block.SetValue(fData);
                }
                break;
        }

        var lutPrecisionPowerOffset = node.depth;

        if (isSigned) {
            int downShift = 31 - lutPrecisionPowerOffset;
            for (var i1 = iData.Length - 1; i1 >= 0; i1--) {
                var v = iData[i1];
                // Each sample holds a sign bit plus a magnitude, and the magnitude is shifted down
                // by 31 minus node.depth. With depth 8 the shift is 23, so a magnitude of 2^30
                // becomes 128, and a negative sample with that magnitude becomes -128.
                iData[i1] = v >= 0 ? (v >> downShift) : -((v & int.MaxValue) >> downShift);
            }
        }
        else {
            float scalingFactor;
            if (isResidual)
            {
                var level = ((IDimensional)agfa).__n62a53631becc854618dcda35(Normalize(), component).Level;
                scalingFactor = ln.Weights[0][0] * (1L << (activeMap[component] + node.Generation + level - node.Depth));
            }
            else
            {
                // Other components pick their weight by node.Level and node.LocationCode, scaled
                // by 2 to the power activeMap[component] plus node.Generation.
                scalingFactor = ln.Weights[node.Level][node.LocationCode] * (1L << (activeMap[component] + node.Generation));
            }

            // Combine quantizer-level scaling and bit-shift scaling
            int downShift = 31 - lutPrecisionPowerOffset;
            // Folding the shift into the factor lets one multiply both restore the magnitude and
            // apply the scale; with depth 8 the factor is divided by 2^23.
            scalingFactor = scalingFactor / (1 << downShift);

            switch (dataType)
            {
                case IntType:
                    for (var i1 = iData.Length - 1; i1 >= 0; i1--) {
                        var v = iData[i1];
                        iData[i1] = (int)(((v >= 0) ? v : -(v & int.MaxValue)) * scalingFactor);
                    }
                    break;
                case FloatType:
                    var width = block.stride;
                    var height = block.arga;
                    var i3 = width * height - 1;
                    // Rows are copied backward from the last sample of the last cropped row. With
                    // width 3, height 2, intBuffer.bytesPerPixel 5 and intBuffer.argb 1, i4 starts
                    // at 8 and copies 8 down to 6, then moves to 3 and copies 3 down to 1.
                    var i4 = intBuffer.argb + (height - 1) * intBuffer.bytesPerPixel + width - 1;
                    var skipR2L = width * (height - 1);
                    while (i3 >= 0) {
                        for (; i3 >= skipR2L; i3--) {
                            var v = fDataCropped[i4--];
                            fData[i3] = ((v >= 0) ? v : -(v & int.MaxValue)) * scalingFactor;
                        }
                        i4 -= intBuffer.bytesPerPixel - width;
                        skipR2L -= width;
                    }
                    break;
            }
        }

        return block;
    }
}
