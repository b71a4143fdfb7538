/*
 * Static entry points for creating, loading and saving IDataStore documents. Loads from a stream,
 * a path string or a byte array all go to dfy.aahh, passing a null rx when no key store is given.
 * Saves and conversions accept only ProjectRoot instances and hand them to ddx. The class also
 * keeps a replaceable default IConfigSource and a lazily created IMetricsProvider shared by all
 * callers.
 */
using System;
using System.IO;

internal sealed class SharedProvider
{
	/// <summary>
	/// Holds fixed metrics values, and ToString returns the stored comment.
	/// </summary>
	private sealed class RuntimeSettings : IMetricsProvider
	{
		private readonly int elementType;

		private readonly int componentType;

		private readonly int verticalComponentType;

		private readonly bool mcuBlockIncludes;

		private readonly int bytePrecision;

		private readonly string comment;

		public RuntimeSettings(int elementType, int componentType, int verticalComponentType, bool mcuBlockIncludes, int bytePrecision, string comment)
		{
			this.elementType = elementType;
			this.componentType = componentType;
			this.verticalComponentType = verticalComponentType;
			this.mcuBlockIncludes = mcuBlockIncludes;
			this.bytePrecision = bytePrecision;
			this.comment = comment;
		}

		public override string ToString()
		{
			return comment;
		}
	}

	private static readonly object syncRoot = new object();

	/// <summary>
	/// ResetProvider replaces this without taking syncRoot.
	/// </summary>
	private static IConfigSource defaultProvider = new duq();

	private static IMetricsProvider instance = null;

	public static IConfigSource GetDefaultProvider()
	{
		return defaultProvider;
	}

	public static IDataStore CreateEmpty()
	{
		return new ProjectRoot();
	}

	public static IDataStore LoadFromStream(Stream inputStream)
	{
		return LoadFromStreamWith(inputStream, null);
	}

	public static IDataStore LoadFromStreamWith(Stream inputStream, rx privateKeyStore)
	{
		return dfy.aahh(inputStream, privateKeyStore);
	}

	public static IDataStore LoadFromString(string inputPath)
	{
		return LoadFromStringWith(inputPath, null);
	}

	public static IDataStore LoadFromStringWith(string inputPath, rx privateKeyStore)
	{
		return dfy.aahh(inputPath, privateKeyStore);
	}

	public static IDataStore LoadFromBytes(byte[] input)
	{
		return LoadFromBytesWith(input, null);
	}

	public static IDataStore LoadFromBytesWith(byte[] input, rx privateKeyStore)
	{
		return dfy.aahh(input, privateKeyStore);
	}

	public static void SaveToStream(IDataStore message, Stream output)
	{
		SaveToStreamWith(message, output, null);
	}

	/// <summary>
	/// options may be null, which is what SaveToStream passes.
	/// </summary>
	public static void SaveToStreamWith(IDataStore message, Stream output, StreamOptions options)
	{
		EnsureSupported(message);
		ddx.zxk((ProjectRoot)message, output, options);
	}

	public static byte[] ToBytes(IDataStore message, StreamOptions options)
	{
		EnsureSupported(message);
		return ddx.zxl((ProjectRoot)message, options);
	}

	public static string ToText(IDataStore message, StreamOptions options)
	{
		EnsureSupported(message);
		return ddx.zxk((ProjectRoot)message, options);
	}

	/// <summary>
	/// Any other IDataStore implementation throws NotSupportedException here, before the cast to
	/// ProjectRoot is reached.
	/// </summary>
	private static void EnsureSupported(IDataStore message)
	{
		if (!(message is ProjectRoot))
		{
			throw new NotSupportedException(StringTable.qdu(-1702894967));
		}
	}

	public static void ResetProvider()
	{
		defaultProvider = new duq();
	}

	/// <summary>
	/// Creates the instance once while holding syncRoot. If construction throws, the exception is
	/// written to the console and null is returned, and the next call tries again.
	/// </summary>
	public static IMetricsProvider GetInstance()
	{
		lock (syncRoot)
		{
			if (instance == null)
			{
				try
				{
					instance = new RuntimeSettings(5, 1, 0, mcuBlockIncludes: false, 3, StringTable.qdu(-1702895023));
				}
				catch (Exception value)
				{
					Console.Out.WriteLine(value);
				}
			}
		}
		return instance;
	}
}
