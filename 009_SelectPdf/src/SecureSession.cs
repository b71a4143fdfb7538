/*
 * Builds several small encoding and layout pieces that share no state with one another.
 * SecureSession hashes an issuer's encoded name and key data with a named digest, then packs both
 * hashes with the algorithm and serial number. PbeParameters reads and writes a two-element
 * sequence of salt and iteration count. Cdf97Wavelet splits a strided float signal into low and
 * high bands using four lifting passes and a scaling pass. FormattedField picks page-number text
 * for the current drawing target, and ParagraphStyle routes border settings to a StyleSet while
 * mirroring label changes into a property bag. LazyChildList and PatternMatcher read glyph pattern
 * tables from a binary reader, and LazyChildList defers its child reads until first use.
 */
using System;
using System.Drawing;
using System.IO;

/// <summary>
/// Holds the encoded identifier built once in the constructor; GetChannel returns that same
/// instance on every call.
/// </summary>
internal sealed class SecureSession
{
	private readonly ObjectArray3 channel;

	internal SecureSession(string algorithmId, Record issuer, BigInteger serialNumber)
	{
		// The algorithm is paired with BinaryChunk.Instance as its parameters, and its text form
		// chooses the digest for both hashes below, so both hashes always use the same algorithm.
		ValueNode algorithm = new ValueNode(new ObjectIdentifier(algorithmId), (DerEncodableBase)BinaryChunk.Instance);
		try
		{
			string digestName = algorithm.GetAlgorithm().GetText();
			// The issuer name is taken from the record's encoded content and hashed in its encoded
			// form.
			DistinguishedName issuerName = ServiceCall.FromObject(EncodedValue.FromBytes(issuer.GetEncodedContent())).GetMode();
			ArchiveProvider digest = new ArchiveProvider();
			byte[] nameHash = digest.ComputeHash(digestName, issuerName.GetEncoded());
			ObjectPair keyInfo = EncodedPayload.ToPayloadPackage(issuer.CreateHandler());
			ArchiveProvider digest2 = new ArchiveProvider();
			// This hash covers only the bytes returned by GetKeyData on the issuer's key info, not
			// the whole key structure.
			byte[] keyHash = digest2.ComputeHash(digestName, keyInfo.GetKeyData().GetBytes());
			// The fields are stored in this order: algorithm, name hash, key hash, serial number.
			channel = new ObjectArray3(algorithm, (OctetStringValue)new PayloadWriter(nameHash), (OctetStringValue)new PayloadWriter(keyHash), new BinaryValue(serialNumber));
		}
		catch (Exception)
		{
			// Any failure in parsing or hashing becomes a plain Exception with a fixed message, so
			// callers cannot tell which step failed.
			throw new Exception(StringResolver.Decode(-75587159));
		}
	}

	internal ObjectArray3 GetChannel()
	{
		return channel;
	}
}
internal sealed class CloneableBase : ElementProxy
{
	internal CloneableBase ShallowCopy()
	{
		// MemberwiseClone copies field values only, so any referenced objects are shared between
		// the copy and the original.
		return (CloneableBase)MemberwiseClone();
	}
}
internal sealed class PbeParameters : DerEncodableBase
{
	private BinaryValue iterationCount;

	private OctetStringValue salt;

	internal PbeParameters(byte[] saltBytes, int iterations)
	{
		salt = new PayloadWriter(saltBytes);
		iterationCount = new BinaryValue(iterations);
	}

	/// <summary>
	/// Accepts only a two-element sequence, with the salt first and the iteration count second; any
	/// other count throws.
	/// </summary>
	private PbeParameters(EncodableSequence sequence)
	{
		if (sequence.GetCount() != 2)
		{
			throw new ArgumentException(StringResolver.Decode(-75586472));
		}
		salt = OctetStringValue.GetInstance(sequence[0]);
		iterationCount = BinaryValue.FromObject(sequence[1]);
	}

	/// <summary>
	/// An existing instance is returned as is, not copied; null and any other type fail both type
	/// checks and throw ArgumentException.
	/// </summary>
	internal static PbeParameters GetInstance(object value)
	{
		if (value is PbeParameters)
		{
			return (PbeParameters)value;
		}
		if (value is EncodableSequence)
		{
			return new PbeParameters((EncodableSequence)value);
		}
		throw new ArgumentException(StringResolver.Decode(-75586439));
	}

	internal BigInteger GetIterationCount()
	{
		return iterationCount.ToBuffer();
	}

	internal byte[] GetSalt()
	{
		return salt.GetOctets();
	}

	public override EncodedValue GetMetadata()
	{
		// Encodes the salt first and the iteration count second, the order the sequence
		// constructor expects, so the output read back through GetInstance gives the same values.
		return new ElementCollection2(new DerEncodableBase[2] { salt, iterationCount });
	}
}
internal sealed class Cdf97Wavelet : FloatBlockTransform
{
	private static readonly float[] coefficientsA;

	private static readonly float[] coefficientsB;

	[System.Runtime.CompilerServices.SpecialName]
	public override int GetRowCount()
	{
		int count = 4;
		return count;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public override int GetColumnCount()
	{
		int count = 4;
		return count;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public override int GetDepth()
	{
		int depth = 3;
		return depth;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public override int GetStride()
	{
		int stride = 3;
		return stride;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public override int GetOffsetX()
	{
		int offset = 3;
		return offset;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public override int GetOffsetY()
	{
		int offset = 3;
		return offset;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public override int GetLeftMargin()
	{
		int margin = 4;
		return margin;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public override int GetRightMargin()
	{
		int margin = 4;
		return margin;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public override int GetTopMargin()
	{
		return LayoutLevel.Default;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public override bool IsEnabled()
	{
		return false;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public override int GetImplementationType()
	{
		return 0;
	}

	/// <summary>
	/// Reads length samples every inputStep from inputOffset. Odd-position samples become high and
	/// even-position samples become low, so low gets ceil(length/2) entries and high gets
	/// floor(length/2). Four lifting passes alternate between the bands, then a scaling pass runs;
	/// each pass reads values the previous one wrote, so their order cannot change.
	/// </summary>
	public override void TransformForward(float[] input, int inputOffset, int length, int inputStep, float[] low, int lowOffset, int lowStep, float[] high, int highOffset, int highStep)
	{
		int step = 2 * inputStep;
		int inputIndex = inputOffset + inputStep;
		int lowIndex = lowOffset;
		int highIndex = highOffset;
		int i = 1;
		int end = length - 1;
		while (i < end)
		{
			// Each odd sample is corrected by its two even neighbours. With length 4 this loop
			// runs once (i=1), computing high[0] from x0, x1 and x2.
			high[highIndex] = input[inputIndex] + -1.5861343f * (input[inputIndex - inputStep] + input[inputIndex + inputStep]);
			inputIndex += step;
			highIndex += highStep;
			i += 2;
		}
		// With an even length the last odd sample has no right neighbour, so its single left
		// neighbour is used at twice the weight (-3.1722686 = 2 × -1.5861343), as if the signal
		// were mirrored. For length 4 this gives high[1] = x3 - 3.1722686·x2.
		if (length % 2 == 0)
		{
			high[highIndex] = input[inputIndex] + -3.1722686f * input[inputIndex - inputStep];
		}
		inputIndex = inputOffset;
		lowIndex = lowOffset;
		highIndex = highOffset;
		// low[0] has only high[0] beside it, so it also uses the doubled weight; a one-sample
		// signal is copied unchanged and gets no high entry.
		if (length > 1)
		{
			low[lowIndex] = input[inputIndex] + -0.105960235f * high[highIndex];
		}
		else
		{
			low[lowIndex] = input[inputIndex];
		}
		inputIndex += step;
		lowIndex += lowStep;
		highIndex += highStep;
		i = 2;
		end = length - 1;
		while (i < end)
		{
			low[lowIndex] = input[inputIndex] + -0.052980117f * (high[highIndex - highStep] + high[highIndex]);
			inputIndex += step;
			lowIndex += lowStep;
			highIndex += highStep;
			i += 2;
		}
		// An odd length above 2 ends on an even sample whose only neighbour is the last high
		// value, which again gets the doubled weight.
		if (length % 2 == 1 && length > 2)
		{
			low[lowIndex] = input[inputIndex] + -0.105960235f * high[highIndex - highStep];
		}
		lowIndex = lowOffset;
		highIndex = highOffset;
		i = 1;
		end = length - 1;
		while (i < end)
		{
			// The third and fourth passes repeat this pattern with the roles swapped, updating the
			// bands in place; each boundary case again doubles the single-neighbour weight.
			high[highIndex] += 0.8829111f * (low[lowIndex] + low[lowIndex + lowStep]);
			lowIndex += lowStep;
			highIndex += highStep;
			i += 2;
		}
		if (length % 2 == 0)
		{
			high[highIndex] += 1.7658222f * low[lowIndex];
		}
		lowIndex = lowOffset;
		highIndex = highOffset;
		if (length > 1)
		{
			low[lowIndex] += 0.88701373f * high[highIndex];
		}
		lowIndex += lowStep;
		highIndex += highStep;
		i = 2;
		end = length - 1;
		while (i < end)
		{
			low[lowIndex] += 0.44350687f * (high[highIndex - highStep] + high[highIndex]);
			lowIndex += lowStep;
			highIndex += highStep;
			i += 2;
		}
		if (length % 2 == 1 && length > 2)
		{
			low[lowIndex] += 0.88701373f * high[highIndex - highStep];
		}
		lowIndex = lowOffset;
		highIndex = highOffset;
		i = 0;
		// Scales floor(length/2) pairs, and an odd length leaves one extra low value that is
		// scaled after the loop. For length 1 nothing is scaled, so the sample passes through
		// unchanged.
		while (i < (length >> 1))
		{
			low[lowIndex] *= 0.8128931f;
			high[highIndex] *= 1.2301741f;
			lowIndex += lowStep;
			highIndex += highStep;
			i++;
		}
		if (length % 2 == 1 && length != 1)
		{
			low[lowIndex] *= 0.8128931f;
		}
	}

	/// <summary>
	/// Runs the same four passes and scaling with the parity swapped: even-position samples go to
	/// high and odd-position samples go to low, so high holds ceil(length/2) entries. A one-sample
	/// input yields high[0] = 2·x0 and no low entry.
	/// </summary>
	public override void TransformInverse(float[] input, int inputOffset, int length, int inputStep, float[] low, int lowOffset, int lowStep, float[] high, int highOffset, int highStep)
	{
		int step = 2 * inputStep;
		int inputIndex = inputOffset;
		int lowIndex = lowOffset;
		int highIndex = highOffset;
		// The first even sample has only a right neighbour, so the doubled weight applies here.
		if (length > 1)
		{
			high[highIndex] = input[inputIndex] + -3.1722686f * input[inputIndex + inputStep];
		}
		else
		{
			high[highIndex] = input[inputIndex] * 2f;
		}
		inputIndex += step;
		highIndex += highStep;
		int i = 2;
		while (i < length - 1)
		{
			high[highIndex] = input[inputIndex] + -1.5861343f * (input[inputIndex - inputStep] + input[inputIndex + inputStep]);
			inputIndex += step;
			highIndex += highStep;
			i += 2;
		}
		if (length % 2 == 1 && length > 1)
		{
			high[highIndex] = input[inputIndex] + -3.1722686f * input[inputIndex - inputStep];
		}
		inputIndex = inputOffset + inputStep;
		lowIndex = lowOffset;
		highIndex = highOffset;
		i = 1;
		while (i < length - 1)
		{
			low[lowIndex] = input[inputIndex] + -0.052980117f * (high[highIndex] + high[highIndex + highStep]);
			inputIndex += step;
			lowIndex += lowStep;
			highIndex += highStep;
			i += 2;
		}
		if (length > 1 && length % 2 == 0)
		{
			low[lowIndex] = input[inputIndex] + -0.105960235f * high[highIndex];
		}
		lowIndex = lowOffset;
		highIndex = highOffset;
		if (length > 1)
		{
			high[highIndex] += 1.7658222f * low[lowIndex];
		}
		highIndex += highStep;
		i = 2;
		while (i < length - 1)
		{
			high[highIndex] += 0.8829111f * (low[lowIndex] + low[lowIndex + lowStep]);
			lowIndex += lowStep;
			highIndex += highStep;
			i += 2;
		}
		if (length > 1 && length % 2 == 1)
		{
			high[highIndex] += 1.7658222f * low[lowIndex];
		}
		lowIndex = lowOffset;
		highIndex = highOffset;
		i = 1;
		while (i < length - 1)
		{
			low[lowIndex] += 0.44350687f * (high[highIndex] + high[highIndex + highStep]);
			lowIndex += lowStep;
			highIndex += highStep;
			i += 2;
		}
		if (length > 1 && length % 2 == 0)
		{
			low[lowIndex] += 0.88701373f * high[highIndex];
		}
		lowIndex = lowOffset;
		highIndex = highOffset;
		i = 0;
		while (i < (length >> 1))
		{
			low[lowIndex] *= 0.8128931f;
			high[highIndex] *= 1.2301741f;
			lowIndex += lowStep;
			highIndex += highStep;
			i++;
		}
		// An odd length leaves one extra high value after the paired scaling.
		if (length % 2 == 1 && length != 1)
		{
			high[highIndex] *= 1.2301741f;
		}
	}

	public override float[] GetCoefficientsA()
	{
		return coefficientsA;
	}

	public override float[] GetCoefficientsB()
	{
		return coefficientsB;
	}

	public override bool CanAccept(int head, int tail, int offset)
	{
		// Returns true only when head is at least 4 and tail at least 3 for an even offset, or
		// when both are at least 4 for an odd offset.
		if (offset % 2 == 0)
		{
			if (head >= 4 && tail >= 3)
			{
				return true;
			}
			return false;
		}
		if (head >= 4 && tail >= 4)
		{
			return true;
		}
		return false;
	}

	public override bool Equals(object other)
	{
		if (other == this)
		{
			return true;
		}
		// Every instance equals every other one, since the class has no instance fields.
		return other is Cdf97Wavelet;
	}

	public override string ToString()
	{
		return StringResolver.Decode(-75510220);
	}

	public override int GetHashCode()
	{
		return base.GetHashCode();
	}
}
internal sealed class FormattedField : DiagramLayoutBase
{
	/// <summary>
	/// Stays Numeric unless changed through the setter.
	/// </summary>
	private FontData kind = FontData.Numeric;

	public FontData Kind()
	{
		return kind;
	}

	public void Kind(FontData value)
	{
		kind = value;
	}

	public FormattedField()
	{
	}

	public FormattedField(MeasuredText text)
		: base(text)
	{
	}

	public FormattedField(MeasuredText text, CloneableNode node)
		: base(text, node)
	{
	}

	public FormattedField(MeasuredText text, RectangleF bounds)
		: base(text, bounds)
	{
	}

	/// <summary>
	/// Picks the number from the current drawing target. For a PdfPage4 whose document owner is a
	/// PdfDocument3, it is the total page count as plain digits and ignores Kind. For any other
	/// PdfPage4, it is the section's page number formatted with Kind. For a PageElement, it is the
	/// host's page count formatted with Kind. Any other target yields null.
	/// </summary>
	protected internal override string GetText(PageCanvas canvas)
	{
		string text = null;
		if (canvas.GetCurrentTarget() is PdfPage4)
		{
			PdfPage4 page = ReferenceResolver.GetJv(canvas);
			if (page.GetDocument().Owner is PdfDocument3 document)
			{
				text = document.GetPages().GetCount().ToString();
			}
			else
			{
				text = NumberingFormatter.FormatNumber(page.GetDocument().GetPageInfo().GetSection().GetNumbering().GetPageNumber(), Kind());
			}
		}
		else if (canvas.GetCurrentTarget() is PageElement)
		{
			text = NumberingFormatter.FormatNumber((ReferenceResolver.GetCff(canvas).GetHost() as PdfDocument3).GetPages().GetCount(), Kind());
		}
		return text;
	}
}
/// <summary>
/// Pairs a source context with a target page; both are fixed at construction and have no setters.
/// </summary>
internal sealed class NodePair
{
	private ItemContext source;

	private PdfPage4 target;

	public ItemContext Source()
	{
		return source;
	}

	public PdfPage4 Target()
	{
		return target;
	}

	internal NodePair(ItemContext sourceContext, PdfPage4 targetPage)
	{
		source = sourceContext;
		target = targetPage;
	}
}
internal sealed class LazyChildList : DocumentElement
{
	/// <summary>
	/// Offsets are relative to this element's own Offset(); ReadFrom fills them, and they are used
	/// only when Children first loads.
	/// </summary>
	private ushort[] offsets;

	private SequencePattern[] children;

	/// <summary>
	/// Reads every child on the first call and caches the result. It needs ReadFrom to have filled
	/// the offsets, unless ReadElements has already filled the children.
	/// </summary>
	public SequencePattern[] Children()
	{
		if (children == null)
		{
			children = new SequencePattern[offsets.Length];
			for (int i = 0; i < children.Length; i++)
			{
				children[i] = ReadChild(GetSource(), offsets[i]);
			}
		}
		return children;
	}

	private SequencePattern ReadChild(BinaryPacketReader reader, ushort offset)
	{
		// Saving and restoring the position lets the lazy read happen at any time without moving
		// the reader for whoever else is using the same source.
		reader.PushPosition();
		reader.Seek(Offset() + offset, SeekOrigin.Begin);
		SequencePattern pattern = new SequencePattern(GetOwner());
		pattern.ReadFrom(reader);
		reader.PopPosition();
		return pattern;
	}

	public SequencePattern FindChild(ObjectArray array, int offset)
	{
		SequencePattern[] patterns = Children();
		foreach (SequencePattern pattern in patterns)
		{
			// Patterns are tried in table order and the first match wins; matching starts at
			// offset + 1, one past the item at offset.
			if (pattern.MatchAt(array, offset + 1))
			{
				return pattern;
			}
		}
		return null;
	}

	public override void ReadFrom(BinaryPacketReader reader)
	{
		ushort count = reader.ReadUInt16();
		offsets = new ushort[count];
		for (int i = 0; i < count; i++)
		{
			offsets[i] = reader.ReadUInt16();
		}
	}

	internal override void WriteTo(BinarySerializer writer)
	{
		// Writes the count and then each pattern inline, not offsets, which is the layout
		// ReadElements reads, not ReadFrom. Calling Children here forces any pending lazy reads.
		writer.WriteUInt16((ushort)Children().Length);
		for (int i = 0; i < Children().Length; i++)
		{
			Children()[i].WriteTo(writer);
		}
	}

	internal override void ReadElements(BinaryPacketReader reader)
	{
		// Fills the children straight from the stream, so offsets stay unset and Children never
		// needs to seek.
		ushort count = reader.ReadUInt16();
		children = new SequencePattern[count];
		for (int i = 0; i < count; i++)
		{
			SequencePattern pattern = new SequencePattern(GetOwner());
			pattern.ReadElements(reader);
			children[i] = pattern;
		}
	}
}
internal sealed class ParagraphStyle : ISource
{
	private StyleSet styles;

	/// <summary>
	/// Holds only the four labels, each under its own key; this bag is what ISource.Provide hands
	/// out.
	/// </summary>
	private PropertyBag3 properties = new PropertyBag3();

	private LabelItem title;

	private LabelItem subtitle;

	private LabelItem caption;

	private LabelItem footer;

	public LabelItem Title()
	{
		return title;
	}

	public void Title(LabelItem value)
	{
		// Assigning the same reference again does nothing, so the bag is rewritten only on a real
		// change.
		if (title != value)
		{
			title = value;
			properties.SetWrapped(StringResolver.Decode(-75685090), (ISource)title);
		}
	}

	public LabelItem Subtitle()
	{
		return subtitle;
	}

	public void Subtitle(LabelItem value)
	{
		if (subtitle != value)
		{
			subtitle = value;
			properties.SetWrapped(StringResolver.Decode(-75684969), (ISource)subtitle);
		}
	}

	public LabelItem Caption()
	{
		return caption;
	}

	public void Caption(LabelItem value)
	{
		if (caption != value)
		{
			caption = value;
			properties.SetWrapped(StringResolver.Decode(-75685825), (ISource)caption);
		}
	}

	public LabelItem Footer()
	{
		return footer;
	}

	public void Footer(LabelItem value)
	{
		if (footer != value)
		{
			footer = value;
			properties.SetWrapped(StringResolver.Decode(-75684922), (ISource)footer);
		}
	}

	public ParagraphStyle(StyleSet styleSet)
	{
		// A StyleSet is required, because every side accessor below forwards to it.
		if (styleSet == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75576997));
		}
		styles = styleSet;
	}

	public NodeBase Top()
	{
		// The six side accessors keep no state in this class; each reads or writes one style slot
		// on the shared StyleSet, so a change is visible to anything else using that set.
		return styles.DefaultStyle();
	}

	public void Top(NodeBase value)
	{
		styles.SetDefaultStyle(value);
	}

	public NodeBase Right()
	{
		return styles.HeaderStyle();
	}

	public void Right(NodeBase value)
	{
		styles.SetHeaderStyle(value);
	}

	public NodeBase Bottom()
	{
		return styles.TitleStyle();
	}

	public void Bottom(NodeBase value)
	{
		styles.SetTitleStyle(value);
	}

	public NodeBase Left()
	{
		return styles.FooterStyle();
	}

	public void Left(NodeBase value)
	{
		styles.SetFooterStyle(value);
	}

	public NodeBase Start()
	{
		return styles.BodyStyle();
	}

	public void Start(NodeBase value)
	{
		styles.SetBodyStyle(value);
	}

	public NodeBase End()
	{
		return styles.NoteStyle();
	}

	public void End(NodeBase value)
	{
		styles.SetNoteStyle(value);
	}

	PdfObject2 ISource.Provide()
	{
		return properties;
	}
}
internal sealed class PatternMatcher : DocumentElement
{
	private ushort[] codes;

	private TokenReference[] references;

	public bool Matches(ObjectArray array, int offset)
	{
		// Compares each code with the id of the item at offset + 1 + i. The array must hold at
		// least offset + codes.Length + 1 items, and an empty code list always matches.
		for (int i = 0; i < codes.Length; i++)
		{
			if (array[offset + i + 1].GetId() != codes[i])
			{
				return false;
			}
		}
		return true;
	}

	public override void ReadFrom(BinaryPacketReader reader)
	{
		// Both counts are read first, then the codes, then the reference records, which follow the
		// codes directly in the stream.
		ushort codeCount = reader.ReadUInt16();
		ushort referenceCount = reader.ReadUInt16();
		codes = new ushort[codeCount];
		references = new TokenReference[referenceCount];
		for (int i = 0; i < codeCount; i++)
		{
			codes[i] = reader.ReadUInt16();
		}
		for (int j = 0; j < referenceCount; j++)
		{
			references[j] = new TokenReference(GetOwner());
			references[j].ReadFrom(reader);
		}
	}
}
