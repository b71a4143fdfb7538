/*
 * Sets up a PDF object parser that keeps the reader, a seekable stream, a writer and a lexer over
 * that stream. Later parsing steps track the current token and queue pending integers. The
 * constructor rejects any null argument before storing anything.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Resources;

namespace Select.Pdf;

internal sealed class PdfObjectParser
{
	private enum ParseError
	{
		None,
		Unexpected,
		BadlyFormedReal,
		BadlyFormedInteger,
		BadlyFormedHexString,
		BadlyFormedDictionary,
		UnknownStreamLength
	}

	private PdfReader reader;

	private SeekableStreamReader streamReader;

	private PdfLexer lexer;

	private PdfToken currentToken;

	private Queue<int> pendingNumbers = new Queue<int>();

	private DocumentWriter2 writer;

	private bool firstFlag;

	private bool secondFlag;

	private bool thirdFlag;

	public PdfObjectParser(PdfReader reader, SeekableStreamReader streamReader, DocumentWriter2 writer)
	{
		// The checks run in the order streamReader, reader, writer, so only the first null
		// argument is reported.
		if (streamReader == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75571394));
		}
		if (reader == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75571403));
		}
		if (writer == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75572032));
		}
		this.streamReader = streamReader;
		this.reader = reader;
		this.writer = writer;
		// The lexer reads the same streamReader instance, so it and this parser share one stream
		// position.
		lexer = new PdfLexer(streamReader);
	}
}
