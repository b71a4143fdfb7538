/*
 * Downloads every data blob linked to a record and accepts the record as soon as one blob
 * validates it against its issuer.
 */
using System;
using System.Collections.Generic;

internal sealed class SignatureChecker
{

	private UrlFetcher fetcher;

	private ParserState parserState;

	internal SignatureChecker(Record record, ParserState state)
	{
		fetcher = new UrlFetcher(record);
		parserState = state;
	}

	internal bool HasValidSignature(Record record, Record issuer, DateTime time)
	{
		// Fetching is done once per call; if nothing comes back, the loop does not run and the
		// result is false.
		ICollection<byte[]> downloads = fetcher.DownloadAll(record, null);
		DateTime t = DateTime.Now;
		foreach (byte[] item in downloads)
		{
			BerParser parser = new BerParser(item);
			CertificateValidator validator = new CertificateValidator(TripleSequence.FromData((EncodableSequence)parser.ReadNextElement()));
			if (validator.Validate(record, issuer, time))
			{
				return true;
			}
			// A blob that rejects the given time is retried at the current time, so either moment
			// can make it pass.
			if (validator.Validate(record, issuer, t))
			{
				return true;
			}
		}
		return false;
	}
}
