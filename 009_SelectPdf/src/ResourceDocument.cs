/*
 * Loads an XML document from a stream object, or from an array of named stream objects, resolved
 * through a PdfWriter. For an array, the bytes of every payload are concatenated into one stream
 * that is parsed as a single XML document. Each payload is also kept by name for the indexer. An
 * XmlLookup wraps the document with a namespace manager and is built only when first requested.
 */
using System;
using System.Collections;
using System.IO;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Xml;
internal sealed partial class ResourceDocument
{
	internal sealed partial class XmlLookup
	{
		private ResourceDocument owner;

		private bool loaded;

		private XmlNamespaceManager namespaceManager;

		/// <summary>
		/// Created only through GetLookup, which caches one instance per document.
		/// </summary>
		public XmlLookup(ResourceDocument document)
		{
			owner = document;
			namespaceManager = aimj();
		}
	}

	private XmlDocument xmlDocument;

	private XmlLookup lookup;

	private PdfWriter pdfWriter;

	/// <summary>
	/// Filled only when the source resolves to an array; it stays null for a single payload.
	/// </summary>
	private Hashtable parts;

	/// <summary>
	/// Set only for a single-payload source; array sources leave it null.
	/// </summary>
	private BufferedPayload resource;

	public ResourceDocument(PdfWriter writer, PdfObject source)
	{
		if (writer == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		pdfWriter = writer;
		// The resolved object, not the source itself, decides between the array path and the
		// single-payload path.
		PdfObject resolved = pdfWriter.WriteObject(source);
		MemoryStream memoryStream;
		if (resolved is PdfArray)
		{
			memoryStream = ReadParts(resolved as PdfArray);
		}
		else
		{
			if (!(resolved is BufferedPayload))
			{
				throw new Exception(StringResolver.Decode(-75894245));
			}
			BufferedPayload payload = resolved as BufferedPayload;
			resource = payload;
			// WriteValues runs before ToBytes, the same order that ReadParts uses.
			payload.WriteValues();
			memoryStream = new MemoryStream();
			byte[] array = payload.ToBytes();
			memoryStream.Write(array, 0, array.Length);
		}
		xmlDocument = new XmlDocument();
		// With no resolver, loading does not fetch external entities or DTDs referenced by the
		// XML.
		xmlDocument.XmlResolver = null;
		// Writing left the position at the end; without rewinding, Load would see no input.
		memoryStream.Position = 0L;
		xmlDocument.Load(memoryStream);
	}

	internal XmlLookup GetLookup()
	{
		if (lookup == null)
		{
			lookup = new XmlLookup(this);
		}
		return lookup;
	}

	internal XmlDocument GetDocument()
	{
		return xmlDocument;
	}

	internal BufferedPayload GetResource()
	{
		return resource;
	}

	[IndexerName("auys")]
	internal BufferedPayload this[string name]
	{
		get
		{
			if (name == null)
			{
				throw new Exception(StringResolver.Decode(-75901179));
			}
			if (name == string.Empty)
			{
				throw new Exception(StringResolver.Decode(-75891585));
			}
			// An unknown name gives null rather than throwing.
			if (parts == null)
			{
				return null;
			}
			return parts[name] as BufferedPayload;
		}
	}

	private MemoryStream ReadParts(PdfArray array)
	{
		parts = new Hashtable();
		string text = null;
		MemoryStream result = new MemoryStream();
		// Each TextString names the payloads that follow it. A WrappedSource before any name would
		// be stored under a null key, which Hashtable rejects. A repeated name keeps only the last
		// payload, while all bytes still go to the stream.
		foreach (PdfObject item in array)
		{
			if (item is TextString)
			{
				text = (item as TextString).xoq();
			}
			else
			{
				if (!(item is WrappedSource))
				{
					throw new Exception(StringResolver.Decode(-75894245));
				}
				BufferedPayload payload = pdfWriter.WriteObject(item) as BufferedPayload;
				payload.WriteValues();
				byte[] bytes = payload.ToBytes();
				result.Write(bytes, 0, bytes.Length);
				parts[text] = payload;
			}
		}
		return result;
	}
}
