/*
 * Adapts the untyped block-transform calls of ConvolutionFilter to float arrays. The two object
 * overrides cast source, target and buffer to float[] and forward every offset, count and stride
 * unchanged to the abstract forward or inverse method, which a subclass implements.
 */
using System.Runtime.CompilerServices;

#pragma warning disable 1591

internal abstract class FloatBlockTransform : ConvolutionFilter
{
	public abstract void TransformForward(float[] source, int sourceOffset, int count, int stride, float[] target, int targetOffset, int targetStride, float[] buffer, int bufferOffset, int bufferStride);

	public abstract void TransformInverse(float[] source, int sourceOffset, int count, int stride, float[] target, int targetOffset, int targetStride, float[] buffer, int bufferOffset, int bufferStride);

	[SpecialName]
	public override int GetBottomMargin()
	{
		// Every subclass reports a margin of 4 unless it overrides this again.
		return 4;
	}

	public override void TransformForwardBlock(object source, int sourceOffset, int count, int stride, object target, int targetOffset, int targetStride, object buffer, int bufferOffset, int bufferStride)
	{
		// The casts throw InvalidCastException when an argument is not a float[]; a null argument
		// passes the cast as null.
		TransformForward((float[])source, sourceOffset, count, stride, (float[])target, targetOffset, targetStride, (float[])buffer, bufferOffset, bufferStride);
	}

	public override void TransformBlock(object source, int sourceOffset, int count, int stride, object target, int targetOffset, int targetStride, object buffer, int bufferOffset, int bufferStride)
	{
		// TransformBlock forwards to the inverse transform, not the forward one.
		TransformInverse((float[])source, sourceOffset, count, stride, (float[])target, targetOffset, targetStride, (float[])buffer, bufferOffset, bufferStride);
	}
}
