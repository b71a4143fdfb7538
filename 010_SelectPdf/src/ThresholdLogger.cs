/*
 * Gates log messages on how the context's level from hwa() compares with a threshold.
 */
using System;

internal sealed class ThresholdLogger
{
	private static readonly ILogWriter logger = LogFactory.pee(typeof(ThresholdLogger));

	/// <summary>
	/// Logs and returns true only when the context's level is below the threshold. A null context
	/// returns false.
	/// </summary>
	public static bool LogIfBelow(Context context, AttributeNames2 level, AttributeKey first, AttributeKey second)
	{
		if (context == null || context.hwa().CompareTo(level) >= 0)
		{
			return false;
		}
		logger.hgk(string.Format(StringTable.qdu(-1702938078), new object[] { first, second, level, context.hwa() }));
		return true;
	}

	/// <summary>
	/// Logs when the context's level is at or above the threshold. The context must not be null.
	/// </summary>
	public static bool LogIfAtLeast(Context context, AttributeNames2 level, string message)
	{
		if (context.hwa().CompareTo(level) < 0)
		{
			return false;
		}
		logger.hgk(message);
		return true;
	}

	/// <summary>
	/// Uses the same gate, but writes through hgh instead of hgk.
	/// </summary>
	public static bool WarnIfAtLeast(Context context, AttributeNames2 level, string message)
	{
		if (context.hwa().CompareTo(level) < 0)
		{
			return false;
		}
		logger.hgh(message);
		return true;
	}
}
