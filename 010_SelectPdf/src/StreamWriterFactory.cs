/*
 * Opens a stream that writes an enveloped data structure. It generates a content key, builds one
 * recipient entry per registered builder and writes the outer headers. It then returns a wrapper
 * whose writes go both through a compressing archive stream and into a sink initialized with the
 * cipher parameters. The structure is completed only when the wrapper is disposed, which closes
 * the nested writers innermost first and inserts the value collected from the sink. SetLevel and
 * SetUseAlternateWriter must be called before Open, because their fields are read there.
 */
using System;
using System.IO;

internal sealed class StreamWriterFactory
	: StreamTransformBase
{
	/// <summary>
	/// Compression level passed to ArchiveFormat.CreateStream; it stays 0 if never set.
	/// </summary>
	private int level;

	private bool useAlternateWriter;

	public void SetLevel(int value)
	{
		level = value;
	}

	public void SetUseAlternateWriter(bool value)
	{
		useAlternateWriter = value;
	}

	/// <summary>
	/// Shared by both public Open overloads, which differ only in the key size given to the key
	/// generator's source.
	/// </summary>
	private Stream Open(Stream output, string algorithm, CipherResult keyGenerator)
	{
		KeyParameter key;
		byte[] keyBytes = keyGenerator.GenerateKey();
		key = KeyParameterFactory.Create(algorithm, keyBytes);

		ItemList3 recipients;
		Asn1Object parameters = CreateParameters(algorithm, keyBytes);
		AlgorithmIdentifier2 algorithmId;
		CipherParameter cipherParameters;
		algorithmId = CreateAlgorithm(algorithm, key, parameters, out cipherParameters);

		recipients = new ItemList3();
		// Each builder wraps the generated key for one recipient, and builder failures are
		// rethrown as CertificateException; with no builders, the recipient set is written empty.
		foreach (IBuilderFactory builder in Builders)
		{
			try
			{
				recipients.Add((Asn1Object)builder.BuildEnvelope(key, Random));
			}
			catch (CryptoException3 e)
			{
				throw new CertificateException(StringTable.GetString(-1703192257), e);
			}
			catch (ParameterException e)
			{
				throw new CertificateException(StringTable.GetString(-1703192368), e);
			}
		}

		return Open(output, algorithmId, cipherParameters, recipients);
	}

	protected Stream Open(Stream output, AlgorithmIdentifier2 algorithmId, CipherParameter cipherParameters, ItemList3 recipients)
	{
		try
		{
			BufferStream contentInfo = new BufferStream(output);
			contentInfo.WriteObject(Defaults.EnvelopedData);

			// The nesting order is fixed: content type, then the envelope opened inside the
			// content info, its version, the recipient set, the algorithm identifier, and last the
			// data section whose stream carries the payload.
			BufferStream envelope = new BufferStream(contentInfo.OpenStream(), 0, true);
			envelope.WriteObject(new Counter(VersionSource.Calculate((ObjectSet)null)));

			Stream content = envelope.OpenStream();

			// The flag selects the writer for the recipient set; false, the default, uses
			// DefaultItemWriter.
			ItemWriter2 writer = useAlternateWriter
				? (ItemWriter2)new AlternateItemWriter(content)
				: new DefaultItemWriter(content);

			foreach (Asn1Object recipient in recipients)
			{
				writer.WriteObject(recipient);
			}
			writer.End();
			envelope.WriteObject(algorithmId);

			BufferStream dataWriter = new BufferStream(content);
			dataWriter.WriteObject(Defaults.Data);

			Stream archive = ArchiveFormat.CreateStream(dataWriter.OpenStream(), 0, false, level);

			IStreamSink sink = SinkHelper.Create(algorithmId.GetAlgorithm());
			sink.Init(cipherParameters);

			// The TeeStream sends every written byte both to the archive stream and to the sink,
			// so the sink sees the data before compression.
			return new StreamWriterFactory.OutputStreamWrapper(
				new TeeStream(archive, new SinkStream(sink)),
				sink, contentInfo, envelope, dataWriter);
		}
		catch (EncodingException e)
		{
			throw new CertificateException(StringTable.GetString(-1703192254), e);
		}
		catch (CryptoException3 e)
		{
			throw new CertificateException(StringTable.GetString(-1703192212), e);
		}
		catch (IOException e)
		{
			throw new CertificateException(StringTable.GetString(-1703192306), e);
		}
	}

    public Stream Open(Stream output, string algorithm)
    {
		CipherResult keyGenerator = KeySizeHelper.Create(algorithm);
		keyGenerator.SetSource(new IPairSource(Random, keyGenerator.GetKeySize()));

		return Open(output, algorithm, keyGenerator);
    }

    public Stream Open(Stream output, string algorithm, int keySize)
    {
		CipherResult keyGenerator = KeySizeHelper.Create(algorithm);
		keyGenerator.SetSource(new IPairSource(Random, keySize));

		return Open(output, algorithm, keyGenerator);
    }

	private sealed class OutputStreamWrapper
		: ByteWriter
	{
		[System.Diagnostics.DebuggerBrowsable(
			System.Diagnostics.DebuggerBrowsableState.Never)]
		private readonly Stream		stream;

		[System.Diagnostics.DebuggerBrowsable(
			System.Diagnostics.DebuggerBrowsableState.Never)]
		private readonly IStreamSink		sink;

		[System.Diagnostics.DebuggerBrowsable(
			System.Diagnostics.DebuggerBrowsableState.Never)]
		private readonly BufferStream		outerWriter;

		[System.Diagnostics.DebuggerBrowsable(
			System.Diagnostics.DebuggerBrowsableState.Never)]
		private readonly BufferStream		envelopeWriter;

		[System.Diagnostics.DebuggerBrowsable(
			System.Diagnostics.DebuggerBrowsableState.Never)]
		private readonly BufferStream		dataWriter;

        public OutputStreamWrapper(
			Stream		stream,
			IStreamSink	sink,
			BufferStream	outerWriter,
			BufferStream	envelopeWriter,
			BufferStream	dataWriter)
        {
			this.stream = stream;
			this.sink = sink;
			this.outerWriter = outerWriter;
			this.envelopeWriter = envelopeWriter;
			this.dataWriter = dataWriter;
        }

        public override void WriteByte(byte value)
		{
			stream.WriteByte(value);
		}

        public override void Write(byte[] buffer, int offset, int count)
		{
			stream.Write(buffer, offset, count);
		}

		protected override void Dispose(
			bool disposing)
		{
			// Order matters here. The tee stream is closed first so all data reaches the archive
			// and the sink, then the data section ends. Only after that are the sink's bytes
			// collected and written into the envelope, before the envelope and outer writer end;
			// collecting them earlier would miss content.
			if (disposing)
			{
				ListFactory.DisposeQuietly(stream);
				dataWriter.End();
				byte[] mac = SinkHelper.Collect(sink);
				envelopeWriter.WriteObject(new ByteArrayWrapper(mac));
				envelopeWriter.End();
				outerWriter.End();
			}
			base.Dispose(disposing);
		}
	}
}
