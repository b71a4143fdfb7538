/*
 * Records failures passed to OnFailure as LogEntry objects. Each entry becomes the last entry, is
 * appended to the entries list while that list is locked, and is then added to eventBus. Clear
 * takes the same lock to empty the list and reset the last entry. The last entry is volatile so it
 * can be read without the lock.
 */
using System;
using System.Collections.Generic;
using System.Threading;

internal sealed class EventNotifier : su {

	public readonly TypeResolver eventBus;
	private volatile LogEntry m_exception;
	public readonly IList<LogEntry> entries;

	public LogEntry GetLastEntry() {
		return m_exception;
	}

	public void Clear() {
		IList<LogEntry> memguard = entries;
		bool lockTaken = false;
		try {
			Monitor.Enter(memguard, ref lockTaken);
			ClearLast();
			entries.Clear();
		} finally {
			if (lockTaken) Monitor.Exit(memguard);
		}
	}

	public void ClearLast() {
		m_exception = null;
	}

	public void Record(LogEntry value) {
		m_exception = value;
		IList<LogEntry> memguard = entries;
		bool lockTaken = false;
		try {
			Monitor.Enter(memguard, ref lockTaken);
			entries.Add(value);
		} finally {
			if (lockTaken) Monitor.Exit(memguard);
		}

		eventBus.Add(value);
	}

	protected override void OnFailure(Severity level, object message, Exception e) {
		LogEntry ex = new LogEntry(this, level, message, e);
		Record(ex);
	}
}
