/// <summary>
/// Holds activation, deactivation, visibility and life-stage settings plus visible and focused
/// flags, and hands its property bag out through ISource.Provide. The setters only change fields;
/// the constructor registers a changing handler on the bag that calls PublishState, which rewrites
/// the bag's entries from the current fields. Each enum setting maps to a name entry, and a value
/// matched by no branch, such as an activation mode outside the three listed, leaves that entry as
/// it was. Visibility writes one name for Default and the other for anything else. The visible and
/// focused flags are always written as AnnotationItem values.
/// </summary>
internal sealed class PageLifecycle : ISource
{
	private ActivationMode activationMode;

	private VisibilityState visibility;

	private DeactivationReason deactivationReason;

	private LifeStage lifeStage;

	private bool focused = false;

	private bool visible = true;

	private PropertyBag3 properties = new PropertyBag3();

	public PageLifecycle()
	{
		this.RegisterHandlers();
	}

	public ActivationMode ActivationMode()
	{
		return this.activationMode;
	}

	public void SetActivationMode(ActivationMode value)
	{
		this.activationMode = value;
	}

	public DeactivationReason DeactivationReason()
	{
		return this.deactivationReason;
	}

	public void SetDeactivationReason(DeactivationReason value)
	{
		this.deactivationReason = value;
	}

	public VisibilityState Visibility()
	{
		return this.visibility;
	}

	public void SetVisibility(VisibilityState value)
	{
		this.visibility = value;
	}

	public LifeStage LifeStage()
	{
		return this.lifeStage;
	}

	public void SetLifeStage(LifeStage value)
	{
		this.lifeStage = value;
	}

	public bool IsVisible()
	{
		return this.visible;
	}

	public void SetVisible(bool value)
	{
		this.visible = value;
	}

	public bool IsFocused()
	{
		return this.focused;
	}

	public void SetFocused(bool value)
	{
		this.focused = value;
	}

	internal PropertyBag3 PropertyBag()
	{
		return this.properties;
	}

	protected void RegisterHandlers()
	{
		this.properties.AddChangingHandler(new FrameHandler(this.OnPropertiesChanging));
	}

	private void OnPropertiesChanging(object sender, ContextEventArgs2 args)
	{
		this.PublishState();
	}

	protected void PublishState()
	{
		if (this.activationMode == global::ActivationMode.PageVisible)
		{
			this.PropertyBag().SetEntry(StringResolver.Decode(-75685348), new PdfName(StringResolver.Decode(-75574161)));
		}
		else if (this.activationMode == global::ActivationMode.UserInterfaceOrErrorDetected)
		{
			this.PropertyBag().SetEntry(StringResolver.Decode(-75685348), new PdfName(StringResolver.Decode(-75574172)));
		}
		else if (this.activationMode == global::ActivationMode.ExplicitActivation)
		{
			this.PropertyBag().SetEntry(StringResolver.Decode(-75685348), new PdfName(StringResolver.Decode(-75574147)));
		}
		if (this.visibility == VisibilityState.Default)
		{
			this.PropertyBag().SetEntry(StringResolver.Decode(-75574262), new PdfName(StringResolver.Decode(-75685020)));
		}
		else
		{
			this.PropertyBag().SetEntry(StringResolver.Decode(-75574262), new PdfName(StringResolver.Decode(-75685083)));
		}
		if (this.deactivationReason == global::DeactivationReason.PageClosed)
		{
			this.PropertyBag().SetEntry(StringResolver.Decode(-75684883), new PdfName(StringResolver.Decode(-75574272)));
		}
		else if (this.deactivationReason == global::DeactivationReason.PageInvisible)
		{
			this.PropertyBag().SetEntry(StringResolver.Decode(-75684883), new PdfName(StringResolver.Decode(-75574247)));
		}
		else if (this.deactivationReason == global::DeactivationReason.ExplicitDeactivation)
		{
			this.PropertyBag().SetEntry(StringResolver.Decode(-75684883), new PdfName(StringResolver.Decode(-75574250)));
		}
		if (this.lifeStage == global::LifeStage.Uninitialized)
		{
			this.PropertyBag().SetEntry(StringResolver.Decode(-75574225), new PdfName(StringResolver.Decode(-75685872)));
		}
		else if (this.lifeStage == global::LifeStage.Instantiated)
		{
			this.PropertyBag().SetEntry(StringResolver.Decode(-75574225), new PdfName(StringResolver.Decode(-75685020)));
		}
		else if (this.lifeStage == global::LifeStage.Live)
		{
			this.PropertyBag().SetEntry(StringResolver.Decode(-75574225), new PdfName(StringResolver.Decode(-75685083)));
		}
		this.PropertyBag().SetEntry(StringResolver.Decode(-75574235), new AnnotationItem(this.visible));
		this.PropertyBag().SetEntry(StringResolver.Decode(-75574222), new AnnotationItem(this.focused));
	}

	PdfObject2 ISource.Provide()
	{
		return this.PropertyBag();
	}
}
