/*
 * Exception type that exposes its inner exception through a GetCause accessor.
 */
using System;

internal class PipelineException : Exception
{
	public Exception GetCause()
	{
		return InnerException;
	}
}
