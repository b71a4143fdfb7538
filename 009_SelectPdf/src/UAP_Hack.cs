/*
 * Keeps several small pieces of rendering and I/O state. A settings record reads and writes named
 * items of an XML element. An index holder and a colour pair store plain values. A transform stack
 * recomputes its combined product after every push or pop and applies it over a base transform. A
 * factory checks stream, sub-protocol, timeout and buffer-size arguments in a fixed order before
 * it creates a buffered socket stream.
 */
using System;
using System.Collections.Generic;

/// <summary>
/// Each property is a getter/setter method pair over a named item from GetItem, so values live in
/// the XML element and not in fields.
/// </summary>
internal sealed class CacheSettings : CachedXmlElement {
	[System.Runtime.CompilerServices.SpecialName]
	protected override string ElementName() {
		return StringResolver.Decode(-75940409);
	}
	[System.Runtime.CompilerServices.SpecialName]
	protected override string ElementNamespace() {
		return StringResolver.Decode(-75940397);
	}
	public string Name() {
		string result = GetItem(StringResolver.Decode(-75940465)).Value();
		return result;
	}
	public void Name(string value) {
		// Null is rejected before the item is touched, so a failed call leaves the stored value
		// unchanged; the same holds for the other string setters.
		if (value == null) throw new System.ArgumentNullException(StringResolver.Decode(-75940465));
		GetItem(StringResolver.Decode(-75940465)).SetValue(value);
	}
	public string Description() {
		string result = GetItem(StringResolver.Decode(-75940450)).Value();
		return result;
	}
	public void Description(string value) {
		if (value == null) throw new System.ArgumentNullException(StringResolver.Decode(-75940450));
		GetItem(StringResolver.Decode(-75940450)).SetValue(value);
	}
	public string Path() {
		string result = GetItem(StringResolver.Decode(-75940433)).Value();
		return result;
	}
	public void Path(string value) {
		if (value == null) throw new System.ArgumentNullException(StringResolver.Decode(-75940433));
		GetItem(StringResolver.Decode(-75940433)).SetValue(value);
	}
	public string Version() {
		string result = GetItem(StringResolver.Decode(-75940418)).Value();
		return result;
	}
	public void Version(string value) {
		if (value == null) throw new System.ArgumentNullException(StringResolver.Decode(-75940418));
		GetItem(StringResolver.Decode(-75940418)).SetValue(value);
	}
	public string Owner() {
		string result = GetItem(StringResolver.Decode(-75940535)).Value();
		return result;
	}
	public void Owner(string value) {
		if (value == null) throw new System.ArgumentNullException(StringResolver.Decode(-75940535));
		GetItem(StringResolver.Decode(-75940535)).SetValue(value);
	}
	public bool IsEnabled() {
		bool result = GetItem(StringResolver.Decode(-75940515)).GetBool();
		return result;
	}
	public void IsEnabled(bool value) {
		GetItem(StringResolver.Decode(-75940515)).SetBool(value);
	}
	public string Label() {
		string result = GetItem(StringResolver.Decode(-75940499)).Value();
		return result;
	}
	public void Label(string value) {
		if (value == null) throw new System.ArgumentNullException(StringResolver.Decode(-75940499));
		GetItem(StringResolver.Decode(-75940499)).SetValue(value);
	}
	public XmlValueField Sequence() {
		// Unlike the scalar properties, this returns the item itself, fetched as a sequence, so
		// callers change its contents directly.
		XmlValueField result = GetItem(StringResolver.Decode(-75940496), ArrayKind.Seq);
		return result;
	}
	protected override void OnCommitted() {
	}
}
/// <summary>
/// Holds the caller's array by reference with no copy, so changes made through either side are seen
/// by both.
/// </summary>
internal sealed class IndexBuffer {
	private int[] indices;
	public int[] Indices() {
		IndexBuffer buffer = this;
		int[] result = buffer.indices;
		return result;
	}
	public void Indices(int[] value) {
		if (indices != value) {
			indices = value;
		}
	}
}
internal sealed class ColorPair {
	private ColorValue foreground;
	private ColorValue background;

	/// <summary>
	/// Both colours start from the same three-component value (255, 255, 255) rather than from
	/// ColorValue's default.
	/// </summary>
	public ColorPair() {
		foreground = new ColorValue((byte)255, (byte)255, (byte)255);
		background = new ColorValue((byte)255, (byte)255, (byte)255);
	}
	public ColorPair(ColorValue foreground, ColorValue background) {
		this.foreground = foreground;
		this.background = background;
	}

	public ColorValue GetBackground() {
		ColorPair pair = this;
		ColorValue result = pair.background;
		return result;
	}
	public void SetBackground(ColorValue value) {
		background = value;
	}
	public ColorValue GetForeground() {
		ColorPair pair = this;
		ColorValue result = pair.foreground;
		return result;
	}
	public void SetForeground(ColorValue value) {
		foreground = value;
	}
}
/// <summary>
/// Keeps a stack of nested transforms over a fixed base; combined is the product of the stacked
/// entries only.
/// </summary>
internal sealed class TransformStack {
	private AffineTransform combined = AffineTransform.Identity();
	private AffineTransform baseTransform = AffineTransform.Identity();
	private Stack<AffineTransform> stack = new Stack<AffineTransform>();

	public TransformStack() {
		baseTransform = AffineTransform.Identity();
	}
	public TransformStack(AffineTransform baseTransform) {
		this.baseTransform = baseTransform;
	}

	public AffineTransform Current() {
		TransformStack transforms = this;
		// When nothing is pushed, the base is returned directly; this also covers the state after
		// Clear, which leaves combined stale.
		if (transforms.stack.Count == 0) return this.baseTransform;
		return transforms.combined * baseTransform;
	}
	public void Push(AffineTransform transform) {
		stack.Push(transform);
		AffineTransform matrix = AffineTransform.Identity();
		// Stack<T> enumerates from the newest entry to the oldest, so pushing A then B gives
		// Identity * B * A.
		foreach (AffineTransform item in stack) {
			matrix *= item;
		}
		combined = matrix;
	}
	public void Pop() {
		// Stack<T>.Pop throws InvalidOperationException on an empty stack, so every Pop must match
		// an earlier Push.
		stack.Pop();
		AffineTransform matrix = AffineTransform.Identity();
		foreach (AffineTransform item in stack) {
			matrix *= item;
		}
		combined = matrix;
	}
	public void Clear() {
		TransformStack transforms = this;
		// Only the entries are dropped; combined is rebuilt by the next Push and is not read while
		// the stack is empty.
		transforms.stack.Clear();
	}
}
internal static class StreamFactory {
	public static BufferedWebSocket CreateBufferedStream(System.IO.Stream stream, string subProtocol, int bufferSize, int messageBufferSize, TimeSpan timeout, bool isServer, System.ArraySegment<byte> buffer) {
		if (stream == null) throw new System.ArgumentNullException(StringResolver.Decode(-76001138));
		// If the stream is neither readable nor writable, the error names the unreadable case.
		if (!stream.CanRead || !stream.CanWrite) {
			throw new System.ArgumentException((!stream.CanRead ? ResourceKeys.StreamNotReadable : ResourceKeys.StreamNotWritable), StringResolver.Decode(-76001147));
		}
		if (subProtocol != null) WebSocketValidation.ValidateToken(subProtocol);
		// InfiniteTimeSpan is -1 ms, so a timeout of -1 ms passes while -2 ms is rejected, as is
		// any other negative span.
		if (timeout != System.Threading.Timeout.InfiniteTimeSpan && timeout < TimeSpan.Zero) {
			throw new System.ArgumentOutOfRangeException(StringResolver.Decode(-76001136), timeout, ResourceKeys.FormatMessage(ResourceKeys.ValueOutOfRange, new object[] { 0 }));
		}
		if (bufferSize <= 0 || messageBufferSize <= 0) {
			// When both sizes are invalid, only bufferSize is reported; for example, sizes 0 and 0
			// name the first argument with the value 0.
			throw new System.ArgumentOutOfRangeException((bufferSize <= 0 ? StringResolver.Decode(-76001104) : StringResolver.Decode(-76001105)), (bufferSize <= 0 ? bufferSize : messageBufferSize), ResourceKeys.FormatMessage(ResourceKeys.ValueOutOfRange, new object[] { 0 }));
		}
		// The caller's segment is wrapped as a nullable value, so a segment is always handed on
		// even when it is empty.
		return BufferedWebSocket.Create(stream, false, subProtocol, timeout, bufferSize, new System.ArraySegment<byte>?(buffer));
	}
}
