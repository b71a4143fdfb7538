/*
 * Loads records from text or from a file, turning any failure in decoding or parsing into a
 * ResourceException. A file name resolves to a path in the given directory or, if none is given,
 * in the directory of the running assembly. The file's bytes are passed through CipherHelper with
 * arguments from ArgumentBuilders.GetPrivateArgsA before ProfileRecord.Parse reads them.
 */
using System;
using System.IO;
using System.Reflection;

internal sealed class DocumentLoader
{
	public ReceiptRecord ParseDocument(string text)
	{
		ReceiptRecord result;
		try
		{
			ReceiptRecord record = ReceiptRecord.Parse(TextCodec.atdu(text));
			result = record;
		}
		catch (Exception)
		{
			// The original exception is dropped, so callers see only the ResourceException.
			throw new ResourceException(StringResolver.Decode(-75756329));
		}
		return result;
	}

	public ProfileRecord LoadDocument(string name)
	{
		return LoadFromDirectory(name, null);
	}

	public ProfileRecord LoadFromDirectory(string name, string directory)
	{
		// Null and the empty string both select the assembly directory.
		if (directory == null || directory == string.Empty)
		{
			directory = GetAssemblyDirectory();
		}
		string path = Path.Combine(directory, string.Format(StringResolver.Decode(-75901038), name));
		return LoadFromPath(path);
	}

	public ProfileRecord LoadFromPath(string path)
	{
		if (!File.Exists(path))
		{
			// Thrown before the try block, so a missing file surfaces as MissingFileException
			// rather than being wrapped.
			throw new MissingFileException(string.Format(StringResolver.Decode(-75901012), path));
		}
		try
		{
			byte[] array = null;
			using FileStream fileStream = new FileStream(path, FileMode.Open, FileAccess.Read);
			using (BinaryReader binaryReader = new BinaryReader(fileStream))
			{
				array = binaryReader.ReadBytes((int)fileStream.Length);
			}
			return ProfileRecord.Parse(CipherHelper.EncryptToText(ArgumentBuilders.GetPrivateArgsA(), array));
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			// The wrapped message includes the path and the original message but not the original
			// exception itself.
			throw new ResourceException(string.Format(StringResolver.Decode(-75901116), path, ex2.Message));
		}
	}

	private string GetAssemblyDirectory()
	{
		return Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
	}
}
