/*
 * Adds observer notification to an enabled flag: a real change is reported through arpp, as 1 when
 * now disabled and 0 when enabled, and setting the current value again sends nothing.
 */
using System.Runtime.CompilerServices;

internal sealed class BooleanSettingItem : ObservedOptions
{

	public override bool GetEnabled()
	{
		return base.GetEnabled();
	}

	public override void SetEnabled(bool value)
	{
		if (base.GetEnabled() != value)
		{
			base.SetEnabled(value);
			this.GetObservers().arpp(StringResolver.Decode(-75605507), (!base.GetEnabled()) ? 1 : 0);
		}
	}

	protected override void Initialize()
	{
		base.Initialize();
		this.GetObservers().arpu(StringResolver.Decode(-75685778), new PdfName(StringResolver.Decode(-75564818)));
	}
}
