/*
 * Writes a text rendering of entries to a file, creating the file or truncating an existing one,
 * then logs the target path. Every piece is encoded as UTF-8 and followed by content.tev().
 */
using System.Collections.Generic;
using System.IO;
using System.Text;

internal sealed class TextFileWriter : IListConsumer
{
	private static readonly ILogWriter log = LogFactory.pee(typeof(TextFileWriter));

	private ITextSource content;

	private FileInfo targetFile;

	public TextFileWriter(ITextSource source, FileInfo outputFile)
	{
		content = source;
		targetFile = outputFile;
	}

	public ITextSource GetContent()
	{
		return content;
	}

	public FileInfo GetTargetFile()
	{
		return targetFile;
	}

	/// <summary>
	/// Writes an optional header, then one piece per entry rendered by hxs, then an optional
	/// footer. The header and footer are skipped when null or empty. The log line is written only
	/// after the stream is closed, and not at all if writing throws.
	/// </summary>
	public void Consume(IList<Entry> commands)
	{
		using (FileStream stream = new FileStream(targetFile.FullName, FileMode.Create))
		{
			string header = content.teu();
			if (header != null && header.Length > 0)
			{
				Checks.yjs(stream, Checks.yjs(header, Encoding.UTF8));
				Checks.yjs(stream, Checks.yjs(content.tev(), Encoding.UTF8));
			}
			foreach (Entry entry in commands)
			{
				Checks.yjs(stream, Checks.yjs(content.hxs(entry), Encoding.UTF8));
				Checks.yjs(stream, Checks.yjs(content.tev(), Encoding.UTF8));
			}
			string footer = content.tet();
			if (footer != null && footer.Length > 0)
			{
				Checks.yjs(stream, Checks.yjs(footer, Encoding.UTF8));
				Checks.yjs(stream, Checks.yjs(content.tev(), Encoding.UTF8));
			}
		}
		log.hgj(MessageFormatter.abzr(StringTable.qdu(-1702906675), StreamOpener.gry(GetTargetFile().ToString())));
	}

	public void SetContent(ITextSource p)
	{
		content = p;
	}

	public void SetTargetFile(FileInfo p)
	{
		targetFile = p;
	}
}
