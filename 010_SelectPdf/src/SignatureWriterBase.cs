/*
 * Produces the recipient data for certificate-based encryption: each recipient entry pairs a
 * certificate element with an integer reference. Each entry's DER-encoded enveloped-data blob is
 * built from a 24-byte block, which is the shared 20-byte seed plus four bytes derived from the
 * reference, and the blob is cached on the entry. BuildSignature writes the identifier, the seed,
 * every entry's blob and optionally four 0xFF bytes into one buffer. WriteAll passes that buffer
 * and the key length to the subclass's WriteBlock, then calls WriteHeader. ComputeHash builds the
 * same kind of buffer from an existing recipients list instead of local entries.
 */
using System;
using System.IO;
using System.Collections;
using System.Collections.Generic;
using System.Resources;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Xml.Linq;

internal abstract class SignatureWriterBase : HandlerBase
{
	/// <summary>
	/// The recipient entries.
	/// </summary>
	private IList<RecipientEntry> entries;

	/// <summary>
	/// The random seed.
	/// </summary>
	private byte[] seed;

	protected internal abstract void WriteHeader(AttributeSet encrypt, bool keepStandardFontType1Fonts, bool keepStandardFontTrueTypeFonts);

	protected internal abstract string GetIdentifier();

	protected internal abstract void WriteBlock(byte[] key, int length);

	protected internal SignatureWriterBase()
	{
		// The 20-byte seed is shared by all entries, and each entry's block starts with a copy of
		// it.
		this.seed = CipherHelper.AllocateBuffer(20);
		this.entries = new List<RecipientEntry>();
	}

	protected internal virtual byte[] BuildSignature(string userpassword, bool metadataencrypted)
	{
		IByteBuffer baos;
		int i;

		try
		{
			baos = HashUtilities.CreateBuffer(userpassword);
			Extensions.WriteBytes(baos, this.CopySeed());
			for(i = 0; i < this.GetEntryCount(); i++)
			{
				byte[] buf = this.GetEntryHash(i);
				Extensions.WriteBytes(baos, buf);
			}
			// When metadata is not encrypted, four 0xFF bytes are appended after the entries, so
			// the same entries give different results for the two settings.
			if(!metadataencrypted)
				Extensions.WriteBytes(baos, new byte[]{255, 255, 255, 255});
		}
		catch(Exception ex)
		{
			// Any failure while building, including envelope encoding in GetEntryHash, is rethrown
			// as CryptoException4 with the original as inner exception.
			throw new CryptoException4(StringTable.Get(-1702982105), ex);
		}
		return Extensions.ToByteArray(baos);
	}

	protected internal static byte[] ComputeHash(AttributeSet encrypt, CipherParameter tag, ChainElement id, bool metadataencrypted, string userpassword)
	{
		NodeList doctrustarr = encrypt.GetNodeList(AttributeKey.Recipients);
		if(doctrustarr == null)
			doctrustarr = encrypt.GetAttributeSet(AttributeKey.CryptFilters).GetAttributeSet(AttributeKey.DefaultCryptFilter).GetNodeList(AttributeKey.Recipients);
		byte[] tagsha = CipherHelper.ResolveFromProvider(tag, id, doctrustarr);
		IByteBuffer baos;
		byte[] result;
		try
		{
			baos = HashUtilities.CreateBuffer(userpassword);
			// Only the first 20 bytes of the value resolved from the recipients list are written,
			// in the place BuildSignature writes its 20-byte seed.
			Extensions.WriteBytes(baos, tagsha, 0, 20);
			for(int j = 0; j < doctrustarr.GetCount(); j++)
			{
				byte[] arrayitem = doctrustarr.GetAt(j).GetBytes();
				Extensions.WriteBytes(baos, arrayitem);
			}

			if(!metadataencrypted)
				Extensions.WriteBytes(baos, new byte[]{255, 255, 255, 255});

			result = Extensions.ToByteArray(baos);
		}
		catch(Exception ex)
		{
			throw new CryptoException4(StringTable.Get(-1702982208), ex);
		}

		return result;
	}

	protected internal virtual void AddEntries(ChainElement[] documents, int[] pageReferenceNumberTable)
	{
		if(documents != null)
			for(int b = 0; b < documents.Length; b++)
			{
				// pageReferenceNumberTable is read in parallel with documents, so it must be at
				// least as long; a null documents array adds nothing.
				this.AddEntry(documents[b], pageReferenceNumberTable[b]);
			}
	}

	protected internal virtual NodeList BuildResult()
	{
		NodeList docarray = null;
		try
		{
			docarray = this.BuildEntryArray();
		}
		catch(Exception edse)
		{
			throw new CryptoException4(StringTable.Get(-1702982105), edse);
		}
		return docarray;
	}

	protected internal virtual void WriteAll(AttributeSet encrypt, ChainElement[] documents, int[] pageReferenceNumberTable, bool metadataencrypted, bool keepStandardFontType1Fonts)
	{
		this.AddEntries(documents, pageReferenceNumberTable);
		// The key length falls back to 40 when the dictionary has no Length entry.
		int keylength = 40;
		Nullable<int> tmp = encrypt.GetInt(AttributeKey.Length);
		if(tmp.HasValue)
			keylength = tmp.Value;
		string userpassword = this.GetIdentifier();
		// Entries are added first because BuildSignature includes every entry present at that
		// moment.
		byte[] sha = this.BuildSignature(userpassword, metadataencrypted);
		this.WriteBlock(sha, keylength);

		this.WriteHeader(encrypt, metadataencrypted, keepStandardFontType1Fonts);
	}

	protected internal virtual void WriteEntry(AttributeSet encrypt, CipherParameter tag, ChainElement id, bool metadataencrypted)
	{
		string userpassword = this.GetIdentifier();
		byte[] sha = SignatureWriterBase.ComputeHash(encrypt, tag, id, metadataencrypted, userpassword);

		int keylength = 40;
		Nullable<int> tmp = encrypt.GetInt(AttributeKey.Length);
		if(tmp.HasValue)
			keylength = tmp.Value;

		this.WriteBlock(sha, keylength);
	}

	private void AddEntry(ChainElement docid, int pageReferenceNumber)
	{
		this.entries.Add(new RecipientEntry(docid, pageReferenceNumber));
	}

	private byte[] CopySeed()
	{
		byte[] u1tmp = new byte[this.seed.Length];
		Array.Copy(this.seed, 0, u1tmp, 0, this.seed.Length);
		return u1tmp;
	}

	private int GetEntryCount()
	{
		return this.entries.Count;
	}

	private byte[] GetEntryHash(int number)
	{
		RecipientEntry docnumber = this.entries[number];
		byte[] hash = docnumber.GetHash();
		// A cached blob is returned as is, so BuildResult after BuildSignature lists the exact
		// bytes already written into the signature rather than building a new envelope.
		if(hash != null)
			return hash;

		ChainElement docid = docnumber.GetElement();
		// Example: reference 4 gives 4 | 0xFFFFF0C0 = 0xFFFFF0C4; clearing the two low bits leaves
		// 0xFFFFF0C4, and adding 1 gives 0xFFFFF0C5.
		int pageReferenceNumber = ((docnumber.GetReference() | -3904) & ~3) + 1;

		byte[] doc = new byte[24];
		byte magicnumber1 = (byte)pageReferenceNumber;
		byte magicnumber2 = (byte)(pageReferenceNumber >> 8);
		byte magicnumber3 = (byte)(pageReferenceNumber >> 16);
		byte magicnumber4 = (byte)(pageReferenceNumber >> 24);
		Array.Copy(this.seed, 0, doc, 0, 20);
		// The value is stored big-endian after the seed, so 0xFFFFF0C5 becomes bytes FF FF F0 C5
		// at positions 20 to 23.
		doc[20] = magicnumber4;
		doc[21] = magicnumber3;
		doc[22] = magicnumber2;
		doc[23] = magicnumber1;

		MemoryStream sha = new MemoryStream();
		DerOutputStream encodestream = new DerOutputStream(sha);
		Asn1Object2 hashcalc = this.CreateEnvelope(doc, docid);
		encodestream.WriteObject(hashcalc);

		hash = sha.ToArray();
		docnumber.SetHash(hash);
		return hash;
	}

	private NodeList BuildEntryArray()
	{
		NodeList documentArray = new NodeList();
		byte[] ret = null;
		for(int b = 0; b < this.entries.Count; b++)
		{
			try
			{
				ret = this.GetEntryHash(b);
				documentArray.Add(new FilterKey(StreamCopier.Wrap(ret)));
			}
			catch(EncodingException)
			{
				// An encoding or I/O failure for any entry makes the whole result null instead of
				// throwing; other exceptions reach BuildResult, which wraps them.
				return null;
			}
			catch(IOException)
			{
				return null;
			}
		}
		return documentArray;
	}

	private Asn1Object2 CreateEnvelope(byte[] doc, ChainElement docid)
	{
		// The 24-byte block is packaged into encrypted data plus a Salt value; the Salt goes into
		// the recipient info, and the encrypted data becomes the envelope's content.
		CipherHelper.CipherPackage md5pair = CipherHelper.CreateCipherPackage(doc);

		RecipientInfo aesgenerator = this.CreateRecipientInfo(docid, md5pair.Salt);

		ByteArrayWrapper norsavan = new ByteArrayWrapper(md5pair.Data);
		DerValueWrapper dae = new DerValueWrapper(new CryptoStream(aesgenerator));
		EncryptedContentInfo param = new EncryptedContentInfo(AlgorithmIds.DataId, md5pair.Transform, norsavan);
		EnvelopedData def = new EnvelopedData(null, dae, param, null);
		ContentInfo encryptstream = new ContentInfo(AlgorithmIds.EnvelopedDataId, def);
		Asn1Object2 encodestream = encryptstream.ToAsn1Object();
		return encodestream;
	}

	private RecipientInfo CreateRecipientInfo(ChainElement id, byte[] key)
	{
		// The certificate's encoding is parsed again to obtain its key algorithm and its issuer
		// and serial number, which identify the recipient in the envelope.
		ItemReader stream = new ItemReader(new System.IO.MemoryStream(id.GetEncoded()));
		ElementChecker derid = ElementChecker.GetInstance(stream.ReadObject());
		AlgorithmIdentifier2 myid = derid.GetKeyInfo().GetAlgorithm();
		AlgorithmId mt = new AlgorithmId(derid.GetIssuer(), derid.GetSerialNumber().GetValue());

		ByteArrayWrapper norsavan = new ByteArrayWrapper(CipherHelper.ProcessCipherStream(id, key, myid));
		RecipientInfo aesgenerator = new RecipientInfo(new RecipientIdentifier(mt), myid, norsavan);
		return aesgenerator;
	}
}
