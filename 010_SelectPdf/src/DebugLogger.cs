using System;
using System.Diagnostics;
using System.Text;

#if DEBUG
[Serializable]
sealed class DebugLogger : LoggerBase
{
	protected override void WriteToDebug(LogLevel loggerLevel, object header, Exception exception)
	{
		var stringBuilder = new StringBuilder();
		RegularWrite(stringBuilder, loggerLevel, header, exception);
		Debug.WriteLine(stringBuilder.ToString());
	}
}
#endif
