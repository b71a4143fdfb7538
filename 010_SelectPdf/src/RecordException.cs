/*
 * An exception that carries an integer error code beside its message and optional inner exception.
 * The code is set once at construction and read back only through GetErrorCode(), since the field
 * is hidden from the debugger view.
 */
using System;
using System.Diagnostics;

internal sealed class RecordException : Exception {
	/// <summary>
	/// Error code
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int m_errorCode;

	/// <summary>
	/// Error code
	/// </summary>
	public int GetErrorCode() {
		return m_errorCode;
	}

	public RecordException(string message, int errorCode)
		: base(message) {
		m_errorCode = errorCode;
	}

	public RecordException(string message, int errorCode, Exception innerException)
		: base(message, innerException) {
		m_errorCode = errorCode;
	}
}
