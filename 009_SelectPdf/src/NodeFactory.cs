/// <summary>
/// Abstract base declaring rotation and two pixel-format state operations; Create always returns a
/// WaveletTileDecoder built from the given measure and parameters.
/// </summary>
internal abstract class NodeFactory : LayoutBase, ITransform, IBounds
{
    public abstract int Rotate(int value);
    public abstract PixelFormat2 CombineState(PixelFormat2 format, int index);
    public abstract PixelFormat2 MergeState(PixelFormat2 format, int index);
    internal static NodeFactory Create(IMeasure measure, ParameterSet2 parameters)
    {
        return new WaveletTileDecoder(measure, parameters);
    }
}
