/*
 * Represents a signing certificate loaded from a file path, a stream, a native certificate
 * context, a chain source, or an existing X509Certificate2. The path and stream constructors first
 * build an X509Certificate2. They then try LoadKeyStore on the raw bytes with the password. If
 * that throws anything, they clear isKeyStoreParsed and fall back to LoadWithPassword. The
 * X509Certificate2 constructor instead fills the subject, issuer, validity, version and serial
 * fields directly and builds the chain array itself.
 */
using System;
using System.Collections.Generic;
using System.IO;

internal sealed partial class Certificate
{
	private enum QuoteState
	{
		InitialSeparator,
		QuoteSpearator
	}

	private BufferDescriptor descriptor;

	private int version;

	private byte[] serialNumber;

	private string issuerName;

	private string subjectName;

	private nint certContext;

	private uint keySpec;

	private DateTime validTo;

	private DateTime validFrom;

	/// <summary>
	/// Each instance holds its own certificate, assigned by the constructor that creates it.
	/// </summary>
	private System.Security.Cryptography.X509Certificates.X509Certificate2 x509Certificate;

	internal fdz certificateInfo;

	internal bool isKeyStoreParsed;

	internal bool fromX509Certificate;

	internal Record[] chain;

	/// <summary>
	/// The three-argument, handle, chain-source and X509 constructors rely on this initializer
	/// alone.
	/// </summary>
	private Dictionary<string, Dictionary<string, string>> nameAttributes = new Dictionary<string, Dictionary<string, string>>();

	public Certificate(string file, string password)
	{
		this.nameAttributes = new Dictionary<string, Dictionary<string, string>>();
		if (file == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75938117));
		}
		if (password == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75938122));
		}
		// The X509Certificate2 constructor throws if the file or password is rejected. That
		// happens outside the try, so such a failure is not sent to the fallback.
		this.x509Certificate = new System.Security.Cryptography.X509Certificates.X509Certificate2(file, password);
		try
		{
			this.LoadKeyStore(this.ReadBytes(file), password.ToCharArray());
		}
		catch (System.Exception)
		{
			this.isKeyStoreParsed = false;
			this.LoadWithPassword(file, password);
		}
	}

	public Certificate(Stream data, string password)
	{
		this.nameAttributes = new Dictionary<string, Dictionary<string, string>>();
		if (data == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75938227));
		}
		if (password == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75938209));
		}
		// The stream is rewound so loading starts from its first byte, whatever the caller left
		// its position at.
		data.Position = 0L;
		this.x509Certificate = new System.Security.Cryptography.X509Certificates.X509Certificate2(this.ReadBytes(data), password);
		try
		{
			this.LoadKeyStore(this.ReadBytes(data), password.ToCharArray());
		}
		catch (System.Exception)
		{
			this.isKeyStoreParsed = false;
			// The stream is rewound again so the fallback reads from the start rather than from
			// where the failed attempt stopped.
			data.Position = 0L;
			this.LoadWithPassword(data, password);
		}
	}

	internal Certificate(ChainSource cert)
	{
		this.LoadCertificate(cert.ruj());
	}

	public Certificate(string file, string password, KeyStorageOptions flag)
	{
		if (file == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75938198));
		}
		if (password == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75938207));
		}
		// The option is converted by name: its ToString text is parsed as X509KeyStorageFlags, so
		// a name with no match there makes Enum.Parse throw ArgumentException.
		System.Security.Cryptography.X509Certificates.X509KeyStorageFlags keyStorageFlags = (System.Security.Cryptography.X509Certificates.X509KeyStorageFlags)System.Enum.Parse(typeof(System.Security.Cryptography.X509Certificates.X509KeyStorageFlags), flag.ToString());
		this.x509Certificate = new System.Security.Cryptography.X509Certificates.X509Certificate2(file, password, keyStorageFlags);
		try
		{
			this.LoadKeyStore(this.ReadBytes(file), password.ToCharArray());
		}
		catch (System.Exception)
		{
			this.isKeyStoreParsed = false;
			this.LoadWithPassword(file, password);
		}
	}

	public Certificate(Stream data, string password, KeyStorageOptions flag)
	{
		if (data == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75938227));
		}
		if (password == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75938180));
		}
		data.Position = 0L;
		System.Security.Cryptography.X509Certificates.X509KeyStorageFlags keyStorageFlags = (System.Security.Cryptography.X509Certificates.X509KeyStorageFlags)System.Enum.Parse(typeof(System.Security.Cryptography.X509Certificates.X509KeyStorageFlags), flag.ToString());
		this.x509Certificate = new System.Security.Cryptography.X509Certificates.X509Certificate2(this.ReadBytes(data), password, keyStorageFlags);
		try
		{
			this.LoadKeyStore(this.ReadBytes(data), password.ToCharArray());
		}
		catch (System.Exception)
		{
			this.isKeyStoreParsed = false;
			data.Position = 0L;
			this.LoadWithPassword(data, password);
		}
	}

	internal Certificate(nint pCertContext)
	{
		// A zero handle is rejected before LoadCertificate can use it.
		if (pCertContext == System.IntPtr.Zero)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75938293));
		}
		this.LoadCertificate(pCertContext);
	}

	public Certificate(System.Security.Cryptography.X509Certificates.X509Certificate2 raw)
	{
		// This path never calls LoadKeyStore, so isKeyStoreParsed stays false.
		fromX509Certificate = true;
		this.x509Certificate = raw;
		subjectName = this.GetName(StringResolver.Decode(-75938298), CertificateNameType.Subject);
		issuerName = this.GetName(StringResolver.Decode(-75938298), CertificateNameType.Issuer);
		validFrom = raw.NotBefore;
		validTo = raw.NotAfter;
		version = raw.Version;
		serialNumber = raw.GetSerialNumber();
		BinaryObjectReader verCert = new BinaryObjectReader();
		using (var certChain = new System.Security.Cryptography.X509Certificates.X509Chain())
		{
			// X509Chain lists elements leaf first. Each element is copied even when Build reports the
			// chain as not valid.
			certChain.Build(raw);
			chain = new Record[certChain.ChainElements.Count];
			for (int i = 0; i < certChain.ChainElements.Count; i++)
			{
				// Each element's DER bytes are parsed into a Record by BinaryObjectReader.
				chain[i] = verCert.ReadFromBytes(certChain.ChainElements[i].Certificate.RawData);
			}
		}
	}
}
