/// <summary>
/// Logs a licence warning for an evaluation or expired copy only after the value from
/// counter.Next() passes threshold, then resets the counter, so warnings stay spaced out however
/// often OnRequest runs.
/// </summary>
internal sealed class ThrottledSender : DispatcherBase
{
	private static readonly int[] thresholds;

	private readonly IdGenerator counter = new IdGenerator();

	private static byte[] evaluationMessage;

	private static byte[] expiredMessage;

	private int noticeCount;

	private int threshold = 10000;

	private ILogWriter logger;

	public ThrottledSender()
		: base(DispatchKind.Default)
	{
	}

	protected internal override void OnRequest(ITitleProvider titleProvider, ReportContext context)
	{
		if (counter.Next() <= threshold)
		{
			return;
		}
		if (LicenseState.IsEvaluation() || LicenseState.IsExpired())
		{
			string message = DataHelper.BytesToString(evaluationMessage, EncodingFactory.Default);
			if (LicenseState.IsExpired())
			{
				message = DataHelper.BytesToString(expiredMessage, EncodingFactory.Default);
			}
			noticeCount++;
			if (noticeCount == 1)
			{
				threshold = thresholds[1];
			}
			else
			{
				threshold = thresholds[2];
			}
			if (logger == null)
			{
				logger = LogFactory.GetLogger(GetType());
			}
			logger.Warn(message);
		}
		// The reset happens even when the licence is fine, so the licence is checked again only
		// after the counter next passes threshold.
		counter.Reset(0L);
	}
}
