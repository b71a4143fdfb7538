/*
 * Assembles an encoded sequence whose parts keep a fixed order: a version tagged 0, an optional
 * header tagged 1, the body untagged, and optional extensions tagged 2. GetMetadata rebuilds the
 * element list on each call; the version appears only when it differs from the default of 0 or
 * writeVersion is set, and a null header or null extensions are left out.
 */
using System;

/// <summary>
/// Builds an encoded sequence with an optional version and optional tagged parts
/// </summary>
internal sealed class ElementBuilder : DerEncodableBase
{
	private static readonly BinaryValue defaultVersion = new BinaryValue(0);

	private readonly BinaryValue version;

	private readonly TaggedObject header;

	private readonly EncodableSequence body;

	private readonly ExpressionTable extensions;

	private bool writeVersion;

	public ElementBuilder(TaggedObject header, EncodableSequence body, ExpressionTable extensions)
	{
		this.version = defaultVersion;
		this.header = header;
		this.body = body;
		this.extensions = extensions;
	}

	public override EncodedValue GetMetadata()
	{
		ElementList4 elements = new ElementList4(Array.Empty<DerEncodableBase>());

		if (!this.version.Equals(defaultVersion) || this.writeVersion)
		{
			elements.AddRange(new DerEncodableBase[] { new TaggedEncoder(true, 0, this.version) });
		}

		if (this.header != null)
		{
			elements.AddRange(new DerEncodableBase[] { new TaggedEncoder(true, 1, this.header) });
		}

		elements.AddRange(new DerEncodableBase[] { this.body });

		if (this.extensions != null)
		{
			elements.AddRange(new DerEncodableBase[] { new TaggedEncoder(true, 2, this.extensions) });
		}

		return new ElementCollection2(elements);
	}
}
