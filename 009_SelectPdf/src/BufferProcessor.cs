/// <summary>
/// Adapts an untyped three-buffer mixing contract to integer sample arrays. The base-class
/// overloads take each buffer as object and cast it to int[], then forward every offset, stride and
/// length unchanged to abstract typed methods that subclasses implement. ChannelCount reports 3 for
/// the input, mix and output buffers.
/// </summary>
internal abstract class BufferProcessor : BoundingBox2
{
    [System.Runtime.CompilerServices.SpecialName]
    public override int ChannelCount()
    {
        return 3;
    }

    public abstract void MixSamples(int[] input, int inputOffset, int inputStride, int inputLength, int[] mix, int mixOffset, int mixStride, int mixLength, int[] output, int outputOffset, int outputLength);

    /// <summary>
    /// Each cast throws InvalidCastException unless the argument is an int[] or null, so callers
    /// must pass integer arrays.
    /// </summary>
    public override void MixBlock(object input, int inputOffset, int inputStride, int inputLength, object mix, int mixOffset, int mixStride, int mixLength, object output, int outputOffset, int outputLength)
    {
        MixSamples((int[])input, inputOffset, inputStride, inputLength, (int[])mix, mixOffset, mixStride, mixLength, (int[])output, outputOffset, outputLength);
    }

    public abstract void MixSamplesScaled(int[] input, int inputOffset, int inputStride, int inputLength, int[] mix, int mixOffset, int mixStride, int mixLength, int[] output, int outputOffset, int outputLength);

    /// <summary>
    /// Forwards to the scaled variant in the same way, with the same casting rule.
    /// </summary>
    public override void MixBlockScaled(object input, int inputOffset, int inputStride, int inputLength, object mix, int mixOffset, int mixStride, int mixLength, object output, int outputOffset, int outputLength)
    {
        MixSamplesScaled((int[])input, inputOffset, inputStride, inputLength, (int[])mix, mixOffset, mixStride, mixLength, (int[])output, outputOffset, outputLength);
    }
}
