/// <summary>
/// Widget annotation whose Shape setter refreshes the caption from ShapeName only when the value
/// changes; kinds not listed get the default name. UpdateReadOnly runs after the base version. When
/// Owner() is set or Changed is true, it creates each of the four sprites at Size() or resizes an
/// existing one, assigns them as the on and off states of the primary and tertiary appearance
/// collections, then calls the OnSpritesRefreshed hook. Otherwise it refreshes each sprite that
/// exists and clears the model's appearance. WireProperties adds one fixed name entry after the
/// base wiring.
/// </summary>
internal class MarkerControl : WidgetAnnotation
{
	private ShapeKind _shape;

	private PdfPage3 _firstSprite;

	private PdfPage3 _secondSprite;

	private PdfPage3 _thirdSprite;

	private PdfPage3 _fourthSprite;

	public ShapeKind Shape() => _shape;

	public void Shape(ShapeKind value)
	{
		if (_shape != value)
		{
			_shape = value;
			Model().Characteristics().SetCaption(ShapeName(_shape));
		}
	}

	internal PdfPage3 FirstSprite() => _firstSprite;

	internal void FirstSprite(PdfPage3 value)
	{
		_firstSprite = value;
	}

	internal PdfPage3 SecondSprite2() => _secondSprite;

	internal void SecondSprite2(PdfPage3 value)
	{
		_secondSprite = value;
	}

	internal PdfPage3 ThirdSprite2() => _thirdSprite;

	internal void ThirdSprite2(PdfPage3 value)
	{
		_thirdSprite = value;
	}

	internal PdfPage3 FourthSprite2() => _fourthSprite;

	internal void FourthSprite2(PdfPage3 value)
	{
		_fourthSprite = value;
	}

	protected string ShapeName(ShapeKind shape)
	{
		switch (shape)
		{
		default:
			return StringResolver.Decode(-75684817);
		case ShapeKind.Circle:
			return StringResolver.Decode(-75685075);
		case ShapeKind.Cross:
			return StringResolver.Decode(-75684365);
		case ShapeKind.Diamond:
			return StringResolver.Decode(-75685864);
		case ShapeKind.Square:
			return StringResolver.Decode(-75682949);
		case ShapeKind.Star:
			return StringResolver.Decode(-75685031);
		}
	}

	protected override void WireProperties()
	{
		base.WireProperties();
		GetProperties().Set(StringResolver.Decode(-75618882), new PdfName(StringResolver.Decode(-75577211)));
	}

	internal override void UpdateReadOnly()
	{
		base.UpdateReadOnly();
		if (Owner() != null || Changed)
		{
			EnsureSprite(ref _firstSprite);
			EnsureSprite(ref _secondSprite);
			EnsureSprite(ref _thirdSprite);
			EnsureSprite(ref _fourthSprite);
			Model().Appearance().GetPrimaryCollection().SetOn(_firstSprite);
			Model().Appearance().GetPrimaryCollection().SetOff(_secondSprite);
			Model().Appearance().GetTertiaryCollection().SetOn(_thirdSprite);
			Model().Appearance().GetTertiaryCollection().SetOff(_fourthSprite);
			OnSpritesRefreshed();
		}
		else
		{
			ReleaseSprite(_firstSprite);
			ReleaseSprite(_secondSprite);
			ReleaseSprite(_thirdSprite);
			ReleaseSprite(_fourthSprite);
		}
	}

	protected virtual void OnSpritesRefreshed()
	{
	}

	private void EnsureSprite(ref PdfPage3 sprite)
	{
		if (sprite == null)
		{
			sprite = new PdfPage3(Size());
		}
		else
		{
			sprite.ResizeTo(Size());
		}
	}

	private void ReleaseSprite(PdfPage3 sprite)
	{
		if (sprite != null)
		{
			sprite.Refresh();
			Model().SetAppearance(null);
		}
	}

	internal override void Initialize()
	{
		base.Initialize();
	}
}
