/*
 * Parses a container read from a stream: the constructor reads the header, the algorithm
 * identifier and the content stream, and builds a ContentRoot from them through KeyFormatter.
 * Later accessors expose the algorithm and its parameters, the digest octets and the section set,
 * reading the optional parts lazily and caching them.
 */
using System.IO;

internal sealed class ArchiveReader : ContentParserBase
{
	internal ContentRoot Root;

	internal ContentParser Container;

	private AlgorithmIdentifier2 source;

	private byte[] bytes;

	private AttributeTable sections;

	private AttributeTable attachments;

	private bool sectionsPending;

	private bool attachmentsPending;

	public ArchiveReader(Stream stream)
		: base(stream)
	{
		sectionsPending = true;
		attachmentsPending = true;
		Container = new ContentParser((IWrappedReader)ContentSequence.GetObject(16u));
		IAttributeValue header = IAttributeValue.GetInstance(Container.GetHeader().ToAsn1Object());
		source = Container.GetAlgorithm();
		IContentStream content = new StreamContent(((IStreamSource)Container.GetContentInfo().GetObject(4)).GetStream());
		IContentProvider provider = new KeyFormatter.Provider(source, content);
		Root = KeyFormatter.Build(header, provider);
	}

	public AlgorithmIdentifier2 GetSource()
	{
		return source;
	}

	public string GetTitle()
	{
		return source.GetAlgorithm().GetId();
	}

	public Asn1Object2 GetInfo()
	{
		Asn1Object parameters = source.GetParameters();
		if (parameters != null)
		{
			return parameters.ToAsn1Object();
		}
		// Null when the algorithm carries no parameters.
		return null;
	}

	public ContentRoot GetRoot()
	{
		return Root;
	}

	public byte[] GetBytes()
	{
		if (bytes == null)
		{
			// The section set is read before the digest, so it is taken from the container first
			// even when the caller only wants the digest.
			GetSections();
			bytes = Container.GetDigest().GetOctets();
		}
		// A copy is returned each time, so callers cannot change the cached digest.
		return ArrayUtil.Clone(bytes);
	}

	public AttributeTable GetSections()
	{
		if (sections == null && sectionsPending)
		{
			INamedNode node = Container.GetSectionSet();
			// Cleared before reading so the set is parsed at most once; when the container has
			// none, later calls return null without asking again.
			sectionsPending = false;
			if (node != null)
			{
				ItemList3 list = new ItemList3();
				IReaderSource item;
				while ((item = node.ReadObject()) != null)
				{
					IWrappedReader reader = (IWrappedReader)item;
					list.Add((Asn1Object)reader.ToAsn1Object());
				}
				sections = new AttributeTable(new DerValueWrapper(list));
			}
		}
		return sections;
	}

	public AttributeTable GetAttachments()
	{
		if (attachments == null && attachmentsPending)
		{
			INamedNode node = Container.GetAttachmentSet();
			attachmentsPending = false;
			if (node != null)
			{
				ItemList3 list = new ItemList3();
				IReaderSource item;
				while ((item = node.ReadObject()) != null)
				{
					IWrappedReader reader = (IWrappedReader)item;
					list.Add((Asn1Object)reader.ToAsn1Object());
				}
				attachments = new AttributeTable(new DerValueWrapper(list));
			}
		}
		return attachments;
	}
}
