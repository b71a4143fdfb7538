/*
 * Checks that a cross-reference reader and a stream text reader are both supplied, stores them,
 * and builds a lexer over that same reader instance. Parsing state and a queue of pending objects
 * are kept per parser. ObjectKey pairs an object URI with a scope object so parsed objects can be
 * looked up, and ParseErrorKind lists the kinds of parse failure.
 */
using System;

internal sealed class PdfParser
{
	private struct ObjectKey
	{
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		public static readonly ObjectKey Empty = new ObjectKey(null, null);

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		public ObjectUri Key;

		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		public PdfObject Scope;

		public ObjectKey(ObjectUri key, PdfObject scope)
		{
			this.Key = key;
			this.Scope = scope;
		}

		public override bool Equals(object obj)
		{
			return this == obj;
		}

		public override int GetHashCode()
		{
			return base.GetHashCode();
		}

		/// <summary>
		/// True only when obj is a boxed ObjectKey whose Key matches under ObjectUri's == and whose
		/// Scope is the very same instance, compared by reference; a null obj or any other type
		/// gives false.
		/// </summary>
		public static bool operator ==(PdfParser.ObjectKey objectKey, object obj)
		{
			return obj != null && obj is PdfParser.ObjectKey && ((PdfParser.ObjectKey)obj).Key == objectKey.Key && (object)objectKey.Scope == (object)((PdfParser.ObjectKey)obj).Scope;
		}

		public static bool operator !=(PdfParser.ObjectKey objectKey, object obj)
		{
			return !(objectKey == obj);
		}
	}

	private enum ParseErrorKind
	{
		None,
		Unexpected,
		BadlyFormedReal,
		BadlyFormedInteger,
		BadlyFormedHexString,
		BadlyFormedDictionary,
		UnknownStreamLength
	}

	private CrossReferenceReader crossReferenceReader;

	private StreamTextReader reader;

	private Lexer lexer;

	private ParserState2 state;

	private System.Collections.Queue pendingObjects = new System.Collections.Queue();

	public PdfParser(CrossReferenceReader crossReferenceReader, StreamTextReader reader)
	{
		// Both arguments are checked before any field is set, so a failed call never leaves a
		// half-built parser.
		if (reader == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		if (crossReferenceReader == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.reader = reader;
		this.crossReferenceReader = crossReferenceReader;
		// The lexer wraps the reader passed in rather than a copy of it.
		lexer = new Lexer(reader);
	}
}
