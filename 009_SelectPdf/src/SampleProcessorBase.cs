/// <summary>
/// Adapts the base class's untyped buffer calls to float arrays, so subclasses only implement
/// TransferBuffers and MixBuffers. ProcessSamples casts its three buffers to float[] and forwards
/// every offset, stride and count unchanged to TransferBuffers. ProcessSamplesAlt does the same
/// into MixBuffers. ChannelCount always reports 4. A buffer that is not a float[] makes the cast
/// throw InvalidCastException before any subclass code runs, while a null buffer passes the cast as
/// null.
/// </summary>
internal abstract class SampleProcessorBase : BoundingBox2
{
    public override int ChannelCount()
    {
        return 4;
    }
    public override void ProcessSamples(object firstBuffer, int firstOffset, int firstStride, int firstCount, object secondBuffer, int secondOffset, int secondStride, int secondCount, object targetBuffer, int targetOffset, int targetCount)
    {
        TransferBuffers(((float[])firstBuffer), firstOffset, firstStride, firstCount, ((float[])secondBuffer), secondOffset, secondStride, secondCount, ((float[])targetBuffer), targetOffset, targetCount);
    }
    public override void ProcessSamplesAlt(object firstBuffer, int firstOffset, int firstStride, int firstCount, object secondBuffer, int secondOffset, int secondStride, int secondCount, object targetBuffer, int targetOffset, int targetCount)
    {
        MixBuffers(((float[])firstBuffer), firstOffset, firstStride, firstCount, ((float[])secondBuffer), secondOffset, secondStride, secondCount, ((float[])targetBuffer), targetOffset, targetCount);
    }
    public abstract void TransferBuffers(float[] firstBuffer, int firstOffset, int firstStride, int firstCount, float[] secondBuffer, int secondOffset, int secondStride, int secondCount, float[] targetBuffer, int targetOffset, int targetCount);

    public abstract void MixBuffers(float[] firstBuffer, int firstOffset, int firstStride, int firstCount, float[] secondBuffer, int secondOffset, int secondStride, int secondCount, float[] targetBuffer, int targetOffset, int targetCount);
}
