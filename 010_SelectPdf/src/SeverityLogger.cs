/*
 * Writes failure messages to the log, tagging each one with a severity that SetSeverity can change
 * in a chained call.
 */
using System;
using System.Linq;

internal sealed class SeverityLogger
{
    private int severity;

    public SeverityLogger(int severity)
    {
        this.severity = severity;
    }

    public SeverityLogger SetSeverity(int severity)
    {
        this.severity = severity;
        return this;
    }

    public int GetSeverity()
    {
        return this.severity;
    }

    public void LogFailure(ajf exc, string message)
    {
        var log = LogFactory.pee(typeof(SeverityLogger));
        // Only when both hrw() and lxv() are present does the log line carry the object number,
        // severity, lxv count and caller's text; otherwise a fixed text is logged and message is
        // dropped.
        if (exc.hrw() != null && exc.lxv() != null)
        {
            var objNo = exc.hrw().wnp();
            var msg = MessageFormatter.abzr(StringTable.qdu(-1702891550),
                new object[] { objNo, this.severity, exc.lxv().Count, message });

            log.hgk(msg);
        }
        else
        {
            log.hgk(StringTable.qdu(-1702891672));
        }
    }
}
